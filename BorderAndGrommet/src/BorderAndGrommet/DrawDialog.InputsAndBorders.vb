' Validates the border and grommet inputs of the dialog, keeps the preview in step with them, and
' draws the border on the active page. Each TextChanged handler first runs validateDecimalNumber,
' which rewrites and colours the box. It then scales the value by calculatedRatio into preview
' units and calls updateGrommets. Finally turnOKOnOff or enableDisableOKBt sets the OK button. The
' create methods find or make the border layer, call resizePage and draw on that layer: either
' four strips filled through a delegate, or thin slices cut from the edge artwork that
' copyShapeToLayer gathers and then stretched outward. Fields such as previewMarginValue carry
' values between handlers, so a border change reuses the margin from the last accepted margin
' entry.
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace BorderAndGrommet
Partial Public Class DrawDialog

    Inherits System.Windows.Controls.UserControl



    ''' <summary>
    ''' Cleans a grommet count box in place and returns True only for a whole number from 2 up to
    ''' one below the longer page side. Every False path colours the box red, except a box with no
    ''' digit at all, which is only emptied.
    ''' </summary>
    Public Function validateNumOfGrommets(ByVal textData As TextBox) As Boolean

        If textData.Text.Length > 0 Then
            ' Cutting to six characters keeps Integer.Parse from overflowing: the largest value
            ' left is 999999.
            If textData.Text.Length > 6 Then
                textData.Text = textData.Text.Substring(0, 6)
            End If
            ' Input with no digit, such as "ab" or a lone "-", is emptied below instead of parsed.
            If Regex.Match(textData.Text, "\d").Success Then
                ' Digits and a leading minus are kept, so a negative count is parsed and marked red.
                textData.Text = Integer.Parse(Regex.Replace(textData.Text, "(?!^-)\D", ""))
                ' Replacing Text moves the caret, so it is put back at the end to let typing
                ' continue.
                textData.Select(textData.Text.Length, 0)
                ' At least two grommets are required, and the count must stay below the longer
                ' page side, converted to Integer.
                If textData.Text > 1 Then
                    ' Example: a 36 by 24 page gives 36, so 35 grommets pass and 36 turns the box
                    ' red.
                    Dim maxNumOfGrommets As Integer
                    If CyrofenDraw.ActivePage.SizeHeight > CyrofenDraw.ActivePage.SizeWidth Then
                        maxNumOfGrommets = CyrofenDraw.ActivePage.SizeHeight
                    Else
                        maxNumOfGrommets = CyrofenDraw.ActivePage.SizeWidth
                    End If

                    ' Text is compared with an Integer through VB's implicit numeric conversion,
                    ' which is possible here because the text was just rewritten from a parsed
                    ' Integer.
                    If textData.Text < maxNumOfGrommets Then
                        textData.BorderBrush = Brushes.DarkGray
                        textData.Foreground = Brushes.Black
                        Return True
                    Else
                        textData.BorderBrush = Brushes.Red
                        textData.Foreground = Brushes.Red
                    End If
                Else
                    textData.BorderBrush = Brushes.Red
                    textData.Foreground = Brushes.Red
                End If
            Else
                textData.Text = ""
            End If
        Else
            textData.BorderBrush = Brushes.Red
            textData.Foreground = Brushes.Red
        End If
        Return False
    End Function


    ''' <summary>
    ''' Cuts a box down to the first number it contains and says whether that number is usable. With
    ''' noZero set, a whole number must also be above zero. A dot decimal is tried before a comma
    ''' decimal. A separator with no digits after it keeps neutral colours but returns False, so
    ''' partial input such as "3." can still be finished.
    ''' </summary>
    Public Function validateDecimalNumber(ByVal textData As TextBox, Optional ByVal noZero As Boolean = False) As Boolean

        If textData.Text.Length > 0 Then
            If Regex.Match(textData.Text, "\d").Success Then
                ' Example: "w1.25in" becomes "1.25". Only the first match is kept, so "1.5 2.5"
                ' becomes "1.5".
                If Regex.Match(textData.Text, "\d*\.\d+").Success Then
                    textData.Text = Regex.Match(textData.Text, "\d*\.\d+").ToString()
                    textData.Select(textData.Text.Length, 0)
                    ' Acceptance then rests on IsNumeric under the current culture.
                    If IsNumeric(textData.Text) Then
                        textData.BorderBrush = Brushes.DarkGray
                        textData.Foreground = Brushes.Black
                        Return True
                    Else
                        textData.BorderBrush = Brushes.Red
                        textData.Foreground = Brushes.Red
                        Return False
                    End If
                ElseIf Regex.Match(textData.Text, "\d*,\d+").Success Then
                    textData.Text = Regex.Match(textData.Text, "\d*,\d+").ToString()
                    textData.Select(textData.Text.Length, 0)
                    If IsNumeric(textData.Text) Then
                        textData.BorderBrush = Brushes.DarkGray
                        textData.Foreground = Brushes.Black
                        Return True
                    Else
                        textData.BorderBrush = Brushes.Red
                        textData.Foreground = Brushes.Red
                        Return False
                    End If
                ElseIf Regex.Match(textData.Text, "\.").Success Then
                    textData.BorderBrush = Brushes.DarkGray
                    textData.Foreground = Brushes.Black
                    Return False
                ElseIf Regex.Match(textData.Text, ",").Success Then
                    textData.BorderBrush = Brushes.DarkGray
                    textData.Foreground = Brushes.Black
                    Return False
                ElseIf Regex.Match(textData.Text, "\d*").Success Then
                    textData.Text = Regex.Match(textData.Text, "\d*").ToString()
                    textData.Select(textData.Text.Length, 0)
                    If IsNumeric(textData.Text) Then

                        ' With noZero, "0" is marked red and rejected while "5" passes.
                        If noZero = True Then
                            If textData.Text > 0 Then
                                textData.BorderBrush = Brushes.DarkGray
                                textData.Foreground = Brushes.Black
                                Return True
                            Else
                                textData.BorderBrush = Brushes.Red
                                textData.Foreground = Brushes.Red
                                Return False
                            End If
                        Else
                            textData.BorderBrush = Brushes.DarkGray
                            textData.Foreground = Brushes.Black
                            Return True
                        End If
                    Else
                        textData.BorderBrush = Brushes.Red
                        textData.Foreground = Brushes.Red
                        Return False
                    End If
                End If
            Else
                ' With no digit, a lone dot is kept as the start of an entry like ".5". Any other
                ' text is wiped and marked red.
                If Regex.Match(textData.Text, "\.").Success Then
                    textData.BorderBrush = Brushes.DarkGray
                    textData.Foreground = Brushes.Black
                    Return False
                Else
                    textData.Text = ""
                    textData.BorderBrush = Brushes.Red
                    textData.Foreground = Brushes.Red
                    Return False
                End If
            End If
        Else
            textData.BorderBrush = Brushes.Red
            textData.Foreground = Brushes.Red
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Accepts the margin only up to a quarter of the page's shorter side; a 40 by 30 page gives
    ''' 7.5. On success it resizes the preview grommet holder. It expects marginFromPage.Text to be
    ''' numeric, which marginFromPage_TextChanged checks first with validateDecimalNumber.
    ''' </summary>
    Public Function validateMinMarginValue() As Boolean

        If actualPageSizeHeight > actualPageSizeWidth Then
            maxMarginValue = actualPageSizeWidth / 4
        Else
            maxMarginValue = actualPageSizeHeight / 4
        End If

        If marginFromPage.Text <= maxMarginValue Then
            marginFromPage.BorderBrush = Brushes.DarkGray
            marginFromPage.Foreground = Brushes.Black
            ' Converts the margin to preview units. With calculatedRatio 10, a margin of 1 gives
            ' 10, so the holder shrinks by 20 on each axis, one margin per side.
            previewMarginValue = marginFromPage.Text * calculatedRatio


            ' With grommets in the border, the holder is inset from the border outline. Otherwise
            ' it is inset from the page image itself.
            If grommetsInBorder.IsChecked Then
                grommetsHolder.Height = borderOutline.ActualHeight - (previewMarginValue * 2)
                grommetsHolder.Width = borderOutline.ActualWidth - (previewMarginValue * 2)
                updateGrommets("marginFromPage")
                ' marginFromPageValid keeps this result for code outside this method.
                marginFromPageValid = True
            Else
                grommetsHolder.Height = previewImageHolder.ActualHeight - (previewMarginValue * 2)
                grommetsHolder.Width = previewImageHolder.ActualWidth - (previewMarginValue * 2)
                updateGrommets("marginFromPage")
                marginFromPageValid = True
            End If

            Return True
        Else
            marginFromPage.BorderBrush = Brushes.Red
            marginFromPage.Foreground = Brushes.Red
            marginFromPageValid = False
            Return False
        End If

    End Function


    ''' <summary>
    ''' Runs only while grommets are enabled. A failed format or range check disables OK at once; a
    ''' pass hands the decision to turnOKOnOff.
    ''' </summary>
    Private Sub marginFromPage_TextChanged(sender As Object, e As TextChangedEventArgs)

        If EnableGrommets.IsChecked Then
            If Not validateDecimalNumber(marginFromPage) Then
                DataSource.enableDisableOKBt(False)
            Else
                If Not validateMinMarginValue() Then
                    DataSource.enableDisableOKBt(False)
                Else
                    turnOKOnOff()
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' The grommet size must be above zero. Its preview size is doubled when the page's longer side
    ''' exceeds 48. Example: ratio 5 and size 0.5 give 2.5 on a 30 by 20 page and 5 on a 60 by 40
    ''' page.
    ''' </summary>
    Private Sub grommetSize_TextChanged(sender As Object, e As TextChangedEventArgs)

        If EnableGrommets.IsChecked Then
            If validateDecimalNumber(grommetSize, True) Then
                If grommetSize.Text > 0 Then
                    grommetSize.BorderBrush = Brushes.DarkGray
                    grommetSize.Foreground = Brushes.Black

                    If CyrofenDraw.ActivePage.SizeHeight > CyrofenDraw.ActivePage.SizeWidth Then
                        If CyrofenDraw.ActivePage.SizeHeight > 48 Then 'Drawing window in Cyrofen Draw is 24inch high + top toolbar (size 24)
                            previewGrommetSize = ((grommetSize.Text) * calculatedRatio) * 2
                        Else
                            previewGrommetSize = (grommetSize.Text) * calculatedRatio
                        End If
                    Else
                        If CyrofenDraw.ActivePage.SizeWidth > 48 Then
                            previewGrommetSize = ((grommetSize.Text) * calculatedRatio) * 2
                        Else
                            previewGrommetSize = (grommetSize.Text) * calculatedRatio
                        End If
                    End If

                    updateGrommets("grommetSize")
                Else
                    grommetSize.BorderBrush = Brushes.Red
                    grommetSize.Foreground = Brushes.Red
                End If
            End If
            ' Called even after a rejected entry, so the OK state is rechecked on every edit while
            ' grommets are enabled.
            turnOKOnOff()
        End If

    End Sub


    ''' <summary>
    ''' The border outline is the page image grown by two border widths on each axis. Example: a 200
    ''' px image with border 10 gives an outline of 220. With grommets in the border and a margin of
    ''' 4, the grommet holder is 212. The margin is previewMarginValue from the last accepted margin
    ''' entry.
    ''' </summary>
    Private Sub borderSize_TextChanged(sender As Object, e As TextChangedEventArgs) Handles borderSize.TextChanged

        If EnableBorder.IsChecked Then

            If validateDecimalNumber(borderSize) Then
                previewborderSize = borderSize.Text * calculatedRatio
                If grommetsInBorder.IsChecked Then
                    grommetsHolder.Height = previewImageHolder.ActualHeight + (previewborderSize * 2) - (previewMarginValue * 2)
                    grommetsHolder.Width = previewImageHolder.ActualWidth + (previewborderSize * 2) - (previewMarginValue * 2)
                    borderOutline.Height = previewImageHolder.ActualHeight + (previewborderSize * 2)
                    borderOutline.Width = previewImageHolder.ActualWidth + (previewborderSize * 2)
                    updateGrommets("borderSizeTextChanged")
                    showPreviewPageSize()
                Else
                    borderOutline.Height = previewImageHolder.ActualHeight + (previewborderSize * 2)
                    borderOutline.Width = previewImageHolder.ActualWidth + (previewborderSize * 2)
                    updateGrommets("borderSizeTextChanged")
                    showPreviewPageSize()
                End If
                ' Border types at index 2 and 3 need their mirror or stretch preview rebuilt.
                ' Their container is then sized to match the outline.
                If borderTypeComboBox.SelectedIndex = 3 Or borderTypeComboBox.SelectedIndex = 2 Then
                    generatePreviewMirrorStretch()
                    borderContainer.Height = previewImageHolder.ActualHeight + (previewborderSize * 2)
                    borderContainer.Width = previewImageHolder.ActualWidth + (previewborderSize * 2)
                End If
            End If
            turnOKOnOff()
        End If

    End Sub


    ''' <summary>
    ''' Copies a shape to targetLayer when its bounds reach into the border-wide band along any page
    ''' edge. The else-if chain copies a shape that touches two bands only once, and the result is
    ''' always True.
    ''' </summary>
    Public Function copyShapeToLayer(ByVal currentShape As Cyrofen.Interop.VGCore.Shape, ByVal targetLayer As Cyrofen.Interop.VGCore.Layer) As Boolean
        If currentShape.LeftX < borderSize.Text Then
            ' A locked shape is unlocked only for the copy and locked again right after.
            If currentShape.Locked Then
                currentShape.Locked = False
                currentShape.CopyToLayer(targetLayer)
                currentShape.Locked = True
            Else
                currentShape.CopyToLayer(targetLayer)
            End If
        ElseIf currentShape.TopY > actualPageSizeHeight - borderSize.Text Then
            If currentShape.Locked Then
                currentShape.Locked = False
                currentShape.CopyToLayer(targetLayer)
                currentShape.Locked = True
            Else
                currentShape.CopyToLayer(targetLayer)
            End If
        ElseIf currentShape.RightX > actualPageSizeWidth - borderSize.Text Then
            If currentShape.Locked Then
                currentShape.Locked = False
                currentShape.CopyToLayer(targetLayer)
                currentShape.Locked = True
            Else
                currentShape.CopyToLayer(targetLayer)
            End If
        ElseIf currentShape.BottomY < borderSize.Text Then
            If currentShape.Locked Then
                currentShape.Locked = False
                currentShape.CopyToLayer(targetLayer)
                currentShape.Locked = True
            Else
                currentShape.CopyToLayer(targetLayer)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Draws the same four strips as the colour border but with no fill, so they are transparent.
    ''' </summary>
    Public Function createNoneborder(ByVal unitAwareborderSize As Double) As Boolean
        Return createStripBorder(unitAwareborderSize, Sub(fill) fill.ApplyNoFill())
    End Function

    ''' <summary>
    ''' The solid colour border: the same four strips, filled with the colour picked for it.
    ''' </summary>
    Public Function createColorborder(ByVal unitAwareborderSize As Double) As Boolean
        Return createStripBorder(unitAwareborderSize, Sub(fill) fill.ApplyUniformFill(myNewColor))
    End Function

    ''' <summary>
    ''' Finds or creates the border layer and calls resizePage. It then draws four outline-free
    ''' strips of width unitAwareborderSize along the page edges, each filled by applyFill.
    ''' </summary>
    Private Function createStripBorder(ByVal unitAwareborderSize As Double, ByVal applyFill As Action(Of Cyrofen.Interop.VGCore.Fill)) As Boolean

        Dim borderLayerExists As Boolean = False
        ' Scans from the top layer down and skips the guides layer. The first layer named
        ' Border_and_Grommet_title(3) is reused, so a repeat run draws onto the same layer instead
        ' of adding another.
        For index As Integer = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
            If CyrofenDraw.ActivePage.Layers(index).IsGuidesLayer Then
                Continue For
            End If
            If CyrofenDraw.ActivePage.Layers(index).Name = Border_and_Grommet_title(3) Then
                CyrofenDraw.ActivePage.Layers(index).Activate()
                borderLayerExists = True
                Exit For
            End If
        Next

        If Not borderLayerExists Then
            ' The new layer is activated because the strips are created on the active layer.
            CyrofenDraw.ActivePage.CreateLayer(Border_and_Grommet_title(3)).Activate()
        End If
        ' The page sizes are read after this call, so the strips fit the page as resizePage leaves
        ' it.
        resizePage(unitAwareborderSize)

        ' CreateRectangle takes left, top, right and bottom. Example: a 20 by 10 page with border
        ' 1 gives a top strip from y 9 to 10 across the full width and a right strip from x 19 to
        ' 20 down the full height. Each corner is covered by two strips.
        Dim topRectangle As Cyrofen.Interop.VGCore.Shape = CyrofenDraw.ActiveLayer.CreateRectangle(0, CyrofenDraw.ActivePage.SizeHeight, CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight - unitAwareborderSize)
        topRectangle.Outline.SetNoOutline()
        applyFill(topRectangle.Fill)
        Dim BottomRectangle As Cyrofen.Interop.VGCore.Shape = CyrofenDraw.ActiveLayer.CreateRectangle(0, 0, CyrofenDraw.ActivePage.SizeWidth, unitAwareborderSize)
        BottomRectangle.Outline.SetNoOutline()
        applyFill(BottomRectangle.Fill)
        Dim LeftRectangle As Cyrofen.Interop.VGCore.Shape = CyrofenDraw.ActiveLayer.CreateRectangle(0, CyrofenDraw.ActivePage.SizeHeight, unitAwareborderSize, 0)
        LeftRectangle.Outline.SetNoOutline()
        applyFill(LeftRectangle.Fill)
        Dim RightRectangle As Cyrofen.Interop.VGCore.Shape = CyrofenDraw.ActiveLayer.CreateRectangle(CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight, CyrofenDraw.ActivePage.SizeWidth - unitAwareborderSize, 0)
        RightRectangle.Outline.SetNoOutline()
        applyFill(RightRectangle.Fill)

        Return True
    End Function

    ''' <summary>
    ''' Builds the stretch border. It gathers visible artwork near the page edges onto the border
    ''' layer and cuts slices smallestScale thick off each edge and corner. After resizePage it
    ''' stretches each slice outward to border width. Example: a border of 0.5 gives scaleChange 0.5
    ''' / 0.0125 = 40, so a 0.0125 slice becomes 0.5 thick.
    ''' </summary>
    Public Function createborderStretch(ByVal unitAwareborderSize As Double) As Boolean

        Dim smallestScale As Double = 0.0125
        Dim scaleChange As Double = unitAwareborderSize / smallestScale

        Dim borderLayerExists As Boolean = False
        For index As Integer = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
            If CyrofenDraw.ActivePage.Layers(index).IsGuidesLayer Then
                Continue For
            End If
            If CyrofenDraw.ActivePage.Layers(index).Name = Border_and_Grommet_title(3) Then
                CyrofenDraw.ActivePage.Layers(index).Activate()
                borderLayerExists = True
                Exit For
            End If
        Next

        If Not borderLayerExists Then
            CyrofenDraw.ActivePage.CreateLayer(Border_and_Grommet_title(3)).Activate()
        End If

        ' This empty page-sized rectangle gives the layer at least one shape, so Shapes(1) exists
        ' even when no artwork is copied. It also makes the group span the whole page.
        Dim background As Cyrofen.Interop.VGCore.Shape = CyrofenDraw.ActiveLayer.CreateRectangle(0, CyrofenDraw.ActivePage.SizeHeight, CyrofenDraw.ActivePage.SizeWidth, 0)
        background.Fill.ApplyNoFill()
        background.Outline.SetNoOutline()

        ' Skips guides, hidden layers, the border layer itself and hidden shapes. copyShapeToLayer
        ' then keeps only the shapes near an edge.
        For index As Integer = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
            If CyrofenDraw.ActivePage.Layers(index).IsGuidesLayer Then
                Continue For
            End If
            If Not CyrofenDraw.ActivePage.Layers(index).Visible Then
                Continue For
            End If
            If CyrofenDraw.ActivePage.Layers(index).Name = Border_and_Grommet_title(3) Then
                Continue For
            End If
            If Not CyrofenDraw.ActivePage.Layers(index).Visible Then
                Continue For
            End If

            If CyrofenDraw.ActivePage.Layers(index).Shapes.Count > 0 Then
                For shapeIndex As Integer = CyrofenDraw.ActivePage.Layers(index).Shapes.Count To 1 Step -1
                    If Not CyrofenDraw.ActivePage.Layers(index).Shapes(shapeIndex).Visible Then
                        Continue For
                    End If
                    copyShapeToLayer(CyrofenDraw.ActivePage.Layers(index).Shapes(shapeIndex), CyrofenDraw.ActiveLayer)
                Next
            End If
        Next

        '====================================================================================================================================================
        '-----------------------------------------------Group normal art layer shapes, copy and crop------------------------------------------------------------

        CyrofenDraw.ActiveLayer.Shapes(1).CreateSelection()  'select every thing in the active layer
        ' Selects every shape on the layer, the background included, then groups them and copies
        ' the group to the clipboard.
        For i As Integer = 1 To CyrofenDraw.ActiveLayer.Shapes.Count
            CyrofenDraw.ActiveLayer.Shapes(i).AddToSelection()
        Next
        CyrofenDraw.ActiveSelection.Group()
        CyrofenDraw.ActiveSelection.Copy()

        Dim newActiveLayerTopShape As Cyrofen.Interop.VGCore.ShapeRange
        ' The crop returns the top slice: full page width, smallestScale high, at the top edge. A
        ' paste follows each crop so the next crop has a whole group to cut from. This relies on
        ' the pasted group becoming the active selection. No paste follows the last crop.
        newActiveLayerTopShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, CyrofenDraw.ActivePage.SizeHeight - smallestScale, CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        Dim newActiveLayerBottomShape As Cyrofen.Interop.VGCore.ShapeRange
        newActiveLayerBottomShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, 0, CyrofenDraw.ActivePage.SizeWidth, smallestScale)
        CyrofenDraw.ActiveLayer.Paste()
        Dim newActiveLayerLeftShape As Cyrofen.Interop.VGCore.ShapeRange
        newActiveLayerLeftShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, 0, smallestScale, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        Dim newActiveLayerRightShape As Cyrofen.Interop.VGCore.ShapeRange
        newActiveLayerRightShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", CyrofenDraw.ActivePage.SizeWidth - smallestScale, 0, CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        Dim newActiveLayerTopLeftCornerShape As Cyrofen.Interop.VGCore.ShapeRange
        ' The corner slices are smallestScale squares at each page corner.
        newActiveLayerTopLeftCornerShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, CyrofenDraw.ActivePage.SizeHeight - smallestScale, smallestScale, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        Dim newActiveLayerTopRightCornerShape As Cyrofen.Interop.VGCore.ShapeRange
        newActiveLayerTopRightCornerShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", CyrofenDraw.ActivePage.SizeWidth - smallestScale, CyrofenDraw.ActivePage.SizeHeight - smallestScale, CyrofenDraw.ActivePage.SizeWidth, CyrofenDraw.ActivePage.SizeHeight)
        CyrofenDraw.ActiveLayer.Paste()
        Dim newActiveLayerBottomLeftCornerShape As Cyrofen.Interop.VGCore.ShapeRange
        newActiveLayerBottomLeftCornerShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", 0, 0, smallestScale, smallestScale)
        CyrofenDraw.ActiveLayer.Paste()
        Dim newActiveLayerBottomRightCornerShape As Cyrofen.Interop.VGCore.ShapeRange
        newActiveLayerBottomRightCornerShape = CyrofenDraw.ActiveSelection.CustomCommand("Crop", "CropRectArea", CyrofenDraw.ActivePage.SizeWidth - smallestScale, 0, CyrofenDraw.ActivePage.SizeWidth, smallestScale)

        ' resizePage runs only after all the crops, so the slices are cut from the artwork at its
        ' original page size.
        resizePage(unitAwareborderSize)

        ' With the reference point on the slice's lower edge, the stretch keeps that edge fixed
        ' and grows the slice upward to border height. The move raises it one slice width so its
        ' lower edge sits where its top edge was. The flip then mirrors it vertically.
        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrBottomMiddle
        newActiveLayerTopShape.Stretch(1, scaleChange, False)
        newActiveLayerTopShape.Move(0, smallestScale)
        newActiveLayerTopShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipVertical)

        ' The bottom slice follows the same steps downward, anchored at its top edge.
        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrTopMiddle
        newActiveLayerBottomShape.Stretch(1, scaleChange, False)
        newActiveLayerBottomShape.Move(0, -smallestScale)
        newActiveLayerBottomShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipVertical)


        ' The left and right slices stretch sideways away from the page, anchored on the side that
        ' faces it. Each then moves out one slice width and is mirrored horizontally.
        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrMiddleRight
        newActiveLayerLeftShape.Stretch(scaleChange, 1, False)
        newActiveLayerLeftShape.Move(-smallestScale, 0)
        newActiveLayerLeftShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipHorizontal)

        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrMiddleLeft
        newActiveLayerRightShape.Stretch(scaleChange, 1, False)
        newActiveLayerRightShape.Move(smallestScale, 0)
        newActiveLayerRightShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipHorizontal)

        ' Each corner slice is anchored at the corner facing the page interior and stretched by
        ' scaleChange horizontally. It then moves diagonally outward one slice width on each axis
        ' and is flipped on both axes. For the top-left slice this means a bottom-right anchor and
        ' a move left and up.
        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrBottomRight
        newActiveLayerTopLeftCornerShape.Stretch(scaleChange, 0, False)
        newActiveLayerTopLeftCornerShape.Move(-smallestScale, smallestScale)
        newActiveLayerTopLeftCornerShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)

        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrBottomLeft
        newActiveLayerTopRightCornerShape.Stretch(scaleChange, 0, False)
        newActiveLayerTopRightCornerShape.Move(smallestScale, smallestScale)
        newActiveLayerTopRightCornerShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)

        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrTopRight
        newActiveLayerBottomLeftCornerShape.Stretch(scaleChange, 0, False)
        newActiveLayerBottomLeftCornerShape.Move(-smallestScale, -smallestScale)
        newActiveLayerBottomLeftCornerShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)

        CyrofenDraw.ActiveDocument.ReferencePoint = Cyrofen.Interop.VGCore.cdrReferencePoint.cdrTopLeft
        newActiveLayerBottomRightCornerShape.Stretch(scaleChange, 0, False)
        newActiveLayerBottomRightCornerShape.Move(smallestScale, -smallestScale)
        newActiveLayerBottomRightCornerShape.Flip(Cyrofen.Interop.VGCore.cdrFlipAxes.cdrFlipBoth)

        Return True

    End Function

End Class
End Namespace
