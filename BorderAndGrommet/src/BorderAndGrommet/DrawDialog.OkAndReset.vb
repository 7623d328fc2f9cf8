' Draws a border and grommets on a page of the active CyrofenDRAW document and keeps the dialog's
' fields in step with what a page remembers. okFromOutside first prepares the target page: it
' rebuilds the page in place, makes a new document from the selection, or makes a one-page
' duplicate. It then normalises the units, reads the sizes from the text boxes in inches, calls
' the border and grommet builders, and gathers their shapes onto a marker layer named
' Border_and_Grommet_title(3). Settings and the final page size are stored as properties on that
' marker layer. resetToPresets reads them back into the controls, or loads defaults when the page
' carries no pageProcessed flag, while PersideSpacingValid and validGrommetsOn are the checks
' behind enabling the OK button.
Imports System.Windows
Imports TALNENIX
Imports Cyrofen.Interop.VGCore

Namespace BorderAndGrommet
Partial Public Class DrawDialog
    Inherits System.Windows.Controls.UserControl



    ''' <summary>
    ''' Builds the border and grommets on a page, in one of three ways. A page whose marker layer is
    ''' already flagged is rebuilt in place. A selection is copied to a new document. Otherwise the
    ''' document is duplicated and cut down to the current page. Always returns True; errors from
    ''' CyrofenDRAW or from CDbl propagate.
    ''' </summary>
    Public Function okFromOutside() As Boolean
        GridDialog.Cursor = Input.Cursors.Wait
        'Initialization of variables
        Dim borderGroup As Cyrofen.Interop.CyrofenDRAW.Shape
        Dim grommetsGroup As Cyrofen.Interop.CyrofenDRAW.Shape

        ' Set only when the marker layer found below already carries the pageProcessed flag; it
        ' selects the rebuild path.
        Dim pageIsProcessedFlag As Boolean = False

        'Getting grommet size
        Dim grommetSizeInches As Double

        ' Scans layers from the highest index down, skipping guides layers, and stops at the first
        ' one named Border_and_Grommet_title(3); a marker layer without the flag leaves the flag
        ' False and the page is treated as new.
        For i As Integer = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
            If CyrofenDraw.ActivePage.Layers(i).IsGuidesLayer = False Then
                If CyrofenDraw.ActivePage.Layers(i).Name = Border_and_Grommet_title(3) Then
                    ' The stored property value itself is used as the condition.
                    If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("pageProcessed", 1) Then
                        pageIsProcessedFlag = True
                    End If
                    Exit For
                End If
            End If
        Next i

        If pageIsProcessedFlag Then

            ' Opens one undo group so the whole rebuild undoes as a single step; it is closed near
            ' the end only when the reusedFile flag set below is found on the marker layer.
            CyrofenDraw.ActiveDocument.BeginCommandGroup(Border_and_Grommet_title(3))
            'In case that the page is already processed and another okFromOutside
            'is sent then undo all modifications for the processed page
            For i As Integer = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
                If CyrofenDraw.ActivePage.Layers(i).IsGuidesLayer = False Then
                    If CyrofenDraw.ActivePage.Layers(i).Name = Border_and_Grommet_title(3) Then
                        CyrofenDraw.ActivePage.Layers(i).Delete()
                        Exit For
                    End If
                End If
            Next i
            ' The border layer (title 0) and then the grommets layer (title 1) are removed the
            ' same way; Exit For right after Delete keeps each loop from touching indexes the
            ' deletion has shifted, and only the first match from the top is deleted.
            For i As Integer = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
                If CyrofenDraw.ActivePage.Layers(i).IsGuidesLayer = False Then
                    If CyrofenDraw.ActivePage.Layers(i).Name = Border_and_Grommet_title(0) Then
                        CyrofenDraw.ActivePage.Layers(i).Delete()
                        Exit For
                    End If
                End If
            Next i
            For i As Integer = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
                If CyrofenDraw.ActivePage.Layers(i).IsGuidesLayer = False Then
                    If CyrofenDraw.ActivePage.Layers(i).Name = Border_and_Grommet_title(1) Then
                        CyrofenDraw.ActivePage.Layers(i).Delete()
                        Exit For
                    End If
                End If
            Next i
            ' A fresh marker layer replaces the deleted one; it is given only the reusedFile flag,
            ' which later routes the method to EndCommandGroup instead of ClearUndoList.
            CyrofenDraw.ActivePage.CreateLayer(Border_and_Grommet_title(3))
            CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("reusedFile", 1) = True
            resizePage(0)

        Else
            ' Selection path: the selection becomes its own document, whose page is then fitted to
            ' the artwork.
            If sourceAreaSelectionRadio.IsChecked Then
                currentActiveSelection.CreateDocumentFrom(False)
                Dim currentActvePageGroup As Cyrofen.Interop.CyrofenDRAW.Shape
                ' All shapes are grouped so they can be centred on the page as one unit and
                ' measured; the page is then resized to the group's height and width, so the page
                ' edge touches the artwork on every side, and the group is undone again.
                currentActvePageGroup = CyrofenDraw.ActivePage.Shapes.All.Group
                currentActvePageGroup.CreateSelection()
                CyrofenDraw.ActiveSelection.AlignAndDistribute(cdrAlignDistributeH.cdrAlignDistributeHAlignCenter, cdrAlignDistributeV.cdrAlignDistributeVAlignCenter, cdrAlignShapesTo.cdrAlignShapesToCenterOfPage, cdrDistributeArea.cdrDistributeToSelection)
                CyrofenDraw.ActivePage.SizeHeight = CyrofenDraw.ActiveSelection.SizeHeight
                CyrofenDraw.ActivePage.SizeWidth = CyrofenDraw.ActiveSelection.SizeWidth
                CyrofenDraw.ActiveSelection.Ungroup()

                ' Puts back the document and ruler units recorded earlier, when any were recorded,
                ' so the new document starts in the user's units; the same restore is repeated in
                ' the other branch and again after drawing.
                If Not OriginalDocumentUnits = Nothing Then
                    CyrofenDraw.ActiveDocument.Unit = OriginalDocumentUnits
                    CyrofenDraw.ActiveDocument.Rulers.HUnits = OriginalDocumentRulerH
                    CyrofenDraw.ActiveDocument.Rulers.VUnits = OriginalDocumentRulerV
                End If

                ' Unlike the rebuild path, this marker layer gets pageProcessed, so running the
                ' dialog again on this page takes the rebuild path.
                CyrofenDraw.ActivePage.CreateLayer(Border_and_Grommet_title(3))
                CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("pageProcessed", 1) = True
            Else
                ' Index and name of the source page are kept before Duplicate switches the active
                ' document to the copy.
                currentPageIndex = CyrofenDraw.ActivePage.Index
                currentPageName = CyrofenDraw.ActivePage.Name

                If Not OriginalDocumentUnits = Nothing Then
                    CyrofenDraw.ActiveDocument.Unit = OriginalDocumentUnits
                    CyrofenDraw.ActiveDocument.Rulers.HUnits = OriginalDocumentRulerH
                    CyrofenDraw.ActiveDocument.Rulers.VUnits = OriginalDocumentRulerV
                End If

                CyrofenDraw.ActiveDocument.Duplicate()
                ' Tags the copy's active page so the loop below can tell it apart from the other
                ' pages of the duplicate.
                CyrofenDraw.ActivePage.Properties.Item("pageProcessed", 1) = True
                CyrofenDraw.ActivePage.CreateLayer(Border_and_Grommet_title(3))
                CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("pageProcessed", 1) = True
                If CyrofenDraw.ActiveDocument.Pages.Count > 1 Then
                    ' Trims the duplicate to the tagged page: while the first page is untagged it
                    ' is deleted, and once the tagged page is first, pages are deleted from the
                    ' end. Example with pages A, B (tagged), C: A is deleted, then C, leaving B.
                    Do While (CyrofenDraw.ActiveDocument.Pages.Count > 1)
                        If CyrofenDraw.ActiveDocument.Pages.First.Properties.Item("pageProcessed", 1) Then
                            CyrofenDraw.ActiveDocument.Pages.Last.Delete()
                        Else
                            CyrofenDraw.ActiveDocument.Pages.First.Delete()
                        End If
                    Loop
                End If
                ' The page-level tag is only needed for trimming and is cleared here; the flag on
                ' the marker layer stays.
                CyrofenDraw.ActivePage.Properties.Item("pageProcessed", 1) = False
            End If
        End If

        ' Inch, millimetre and centimetre rulers are left unchanged. Any other ruler unit switches
        ' the document unit to inches in both cases; rulers become inches when the interface
        ' language is US English and millimetres otherwise.
        If CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrInch Then
        ElseIf CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrMillimeter Then
        ElseIf CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrCentimeter Then
        Else
            If CyrofenDraw.UILanguage = cdrTextLanguage.cdrEnglishUS Then
                CyrofenDraw.ActiveDocument.Unit = cdrUnit.cdrInch
                CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrInch
                CyrofenDraw.ActiveDocument.Rulers.VUnits = cdrUnit.cdrInch
            Else
                CyrofenDraw.ActiveDocument.Unit = cdrUnit.cdrInch
                CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrMillimeter
                CyrofenDraw.ActiveDocument.Rulers.VUnits = cdrUnit.cdrMillimeter
            End If
        End If

        ' Called after the units are settled and before the text boxes are read.
        saveFileInfo()
        'Getting border size
        Dim borderSizeInches As Double = CyrofenDraw.ConvertUnits(CDbl(borderSize.Text), CyrofenDraw.ActiveDocument.Rulers.HUnits, cdrUnit.cdrInch)
        'Getting margin from page
        Dim marginFromPageInches As Double = CyrofenDraw.ConvertUnits(CDbl(marginFromPage.Text), CyrofenDraw.ActiveDocument.Rulers.HUnits, cdrUnit.cdrInch)
        ' All three text boxes are read in the horizontal ruler unit and converted to inches
        ' through CDbl, which follows the current culture and throws on text that is not a number.
        ' Example: 25 with millimetre rulers gives 25 / 25.4, about 0.98 inch.
        grommetSizeInches = CyrofenDraw.ConvertUnits(CDbl(grommetSize.Text), CyrofenDraw.ActiveDocument.Rulers.HUnits, cdrUnit.cdrInch)

        ' Both conditions must hold, so a checked but disabled checkbox falls to the separate
        ' mode. In this mode the border is built and grouped first and then grouped again with the
        ' grommets, so one group named Border_and_Grommet_title(1) holds both.
        If grommetsInBorder.IsChecked And grommetsInBorder.IsEnabled Then
            ' Indexes 0 to 3 pick the border builder; any other index draws no border, yet the
            ' grouping below still runs.
            If (borderTypeComboBox.SelectedIndex = 0) Then
                createNoneborder(borderSizeInches)
            ElseIf (borderTypeComboBox.SelectedIndex = 1) Then
                createColorborder(borderSizeInches)
            ElseIf (borderTypeComboBox.SelectedIndex = 2) Then
                createborderStretch(borderSizeInches)
            ElseIf (borderTypeComboBox.SelectedIndex = 3) Then
                createborderMirror(borderSizeInches)
            End If
            ' Everything on the active layer becomes one group named as the border.
            CyrofenDraw.ActiveLayer.Shapes.All.CreateSelection()
            borderGroup = CyrofenDraw.ActiveSelection.Group
            borderGroup.Name = Border_and_Grommet_title(0)
            ' The offset passed to placeGrommets is the page margin plus half the grommet size;
            ' with a margin of 0.5 inch and a grommet of 0.4 inch it is 0.5 + 0.2 = 0.7 inch.
            placeGrommets(marginFromPageInches + (grommetSizeInches / 2), createGrommet(grommetSizeInches))
            ' Selects everything on the active layer, so the border group made above is
            ' grouped together with the grommets.
            CyrofenDraw.ActiveLayer.Shapes.All.CreateSelection()
            grommetsGroup = CyrofenDraw.ActiveSelection.Group
            grommetsGroup.Name = Border_and_Grommet_title(1)
            ' The shapes of the layer named Border_and_Grommet_title(1) are moved onto the marker
            ' layer, after which that layer is deleted, leaving the marker layer holding the
            ' result.
            CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Shapes.All().MoveToLayer(CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)))
            CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Delete()
        Else
            ' Separate mode: grommets are built and grouped on their own before the border, and
            ' the border gets a group of its own.
            If EnableGrommets.IsChecked Then
                placeGrommets(marginFromPageInches + (grommetSizeInches / 2), createGrommet(grommetSizeInches))
                CyrofenDraw.ActiveLayer.Shapes.All.CreateSelection()
                grommetsGroup = CyrofenDraw.ActiveSelection.Group
                grommetsGroup.Name = Border_and_Grommet_title(1)
                ' With no border to come, the grommets move to the marker layer at once; otherwise
                ' their layer stays until the border is done.
                If Not EnableBorder.IsChecked Then
                    CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Shapes.All().MoveToLayer(CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)))
                    CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Delete()
                End If
            End If

            If EnableBorder.IsChecked Then
                If EnableGrommets.IsChecked Then
                    ' The grommets layer is hidden while the border is built and grouped, and made
                    ' visible again before its shapes are moved.
                    CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Visible = False
                End If
                If (borderTypeComboBox.SelectedIndex = 0) Then
                    createNoneborder(borderSizeInches)
                ElseIf (borderTypeComboBox.SelectedIndex = 1) Then
                    createColorborder(borderSizeInches)
                ElseIf (borderTypeComboBox.SelectedIndex = 2) Then
                    createborderStretch(borderSizeInches)
                ElseIf (borderTypeComboBox.SelectedIndex = 3) Then
                    createborderMirror(borderSizeInches)
                End If
                ' Groups every shape of the active layer as the border group named
                ' Border_and_Grommet_title(0).
                CyrofenDraw.ActiveLayer.Shapes.All.CreateSelection()
                borderGroup = CyrofenDraw.ActiveSelection.Group
                borderGroup.Name = Border_and_Grommet_title(0)

                If EnableGrommets.IsChecked Then
                    CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Visible = True
                    CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Shapes.All().MoveToLayer(CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)))
                    CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(1)).Delete()
                End If
            End If
        End If

        ' Sizes were converted and drawn in the units forced above; the recorded user units are
        ' put back here.
        If Not OriginalDocumentUnits = Nothing Then
            CyrofenDraw.ActiveDocument.Unit = OriginalDocumentUnits
            CyrofenDraw.ActiveDocument.Rulers.HUnits = OriginalDocumentRulerH
            CyrofenDraw.ActiveDocument.Rulers.VUnits = OriginalDocumentRulerV
        End If

        ' Leaves the user with the whole page in view, the bottom layer active and nothing
        ' selected.
        CyrofenDraw.ActiveDocument.ActiveWindow.ActiveView.ToFitPage()
        CyrofenDraw.ActivePage.Layers.Bottom.Activate()
        CyrofenDraw.ActiveDocument.ClearSelection()

        'saving the final page size in order to draw rulers
        CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("stretchedPageSizeWidth", 1) = CyrofenDraw.ActivePage.SizeWidth
        CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("stretchedPageSizeHeight", 1) = CyrofenDraw.ActivePage.SizeHeight

        ' reusedFile is set only on the rebuild path, so a fresh document has its undo history
        ' cleared, while a rebuilt page closes the command group opened at the start so the
        ' rebuild undoes in one step.
        If Not CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("reusedFile", 1) Then
            CyrofenDraw.ActiveDocument.ClearUndoList()
        Else
            CyrofenDraw.ActiveDocument.EndCommandGroup()
        End If
        ' Removes the two fixed-name PNG files from the temp folder when they exist.
        If System.IO.File.Exists(System.IO.Path.GetTempPath() & "image.png") Then
            System.IO.File.Delete(System.IO.Path.GetTempPath() & "image.png")
        End If
        If System.IO.File.Exists(System.IO.Path.GetTempPath() & "imageSelection.png") Then
            System.IO.File.Delete(System.IO.Path.GetTempPath() & "imageSelection.png")
        End If

        ' Optimization is switched off on this exit; this method never switches it on.
        CyrofenDraw.Optimization = False

        Return True
    End Function

    ''' <summary>
    ''' Restores the dialog fields either from the settings stored on the marker layer of the active
    ''' page or from the default values, then clears both enable toggles and calls turnOKOnOff.
    ''' Returns True.
    ''' </summary>
    Public Function resetToPresets() As Boolean
        ' Taken only when the marker layer, looked up by name, carries pageProcessed.
        If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("pageProcessed", 1) Then

            'Updating original Page size before stretching
            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("actualPageSizeWidth", 1) Then
                actualPageSizeWidth = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("actualPageSizeWidth", 1)
                ' The preview start is half the growth of the page, one share per side. Example: a
                ' page 14 wide after stretching and a stored width of 12 give (14 - 12) / 2 = 1.
                startPreviewWidth = (CyrofenDraw.ActivePage.SizeWidth - actualPageSizeWidth) / 2
            End If
            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("actualPageSizeHeight", 1) Then
                actualPageSizeHeight = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("actualPageSizeHeight", 1)
                startPreviewHeight = (CyrofenDraw.ActivePage.SizeHeight - actualPageSizeHeight) / 2
            End If

            ' The border colour is restored only together with a non-zero combo index, so a stored
            ' index of 0 leaves both the combo and borderColorHex unchanged.
            If (CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("borderTypeComboBoxSelectedIndex", 1)) Then
                borderTypeComboBox.SelectedIndex = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("borderTypeComboBoxSelectedIndex", 1)
                borderColorHex = (CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("borderColorHex", 1))
            End If

            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("borderSize", 1) Then
                borderSize.Text = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("borderSize", 1)
            End If

            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetSize", 1) Then
                grommetSize.Text = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetSize", 1)
            End If

            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("marginFromPage", 1) Then
                marginFromPage.Text = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("marginFromPage", 1)
            End If

            'Grommet spacing preset settings

            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("numOfGrommetsPerSide", 1) Then
            End If

            ' The four spacing and count values are copied without the truthiness check used for
            ' the settings above.
            grommetSpacingVertical.Text = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetSpacingVertical", 1)
            grommetSpacingHorizontal.Text = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetSpacingHorizontal", 1)
            numOfGrommetsVertical.Text = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("numOfGrommetsVertical", 1)
            numOfGrommetsHorizontal.Text = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("numOfGrommetsHorizontal", 1)

            ' A truthy distributionSpacing selects the spacing mode, anything else the per-side
            ' mode; the mode function runs before the radio button is checked.
            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("distributionSpacing", 1) Then
                grommetsSpacingRadioFunction()
                grommetsSpacingRadio.IsChecked = True
            Else
                grommetsPerSideRadioFunction()
                grommetsPerSideRadio.IsChecked = True
            End If

            ' The spacing and count inputs are hidden afterwards, whichever mode was restored.
            grommetSpacingVertical.Visibility = Visibility.Hidden
            grommetSpacingHorizontal.Visibility = Visibility.Hidden
            grommetSpacingVerticalLabel.Visibility = Visibility.Hidden
            grommetSpacingHorizontalLabel.Visibility = Visibility.Hidden
            grommetSpacingVerticalUnits.Visibility = Visibility.Hidden
            grommetSpacingHorizontalUnits.Visibility = Visibility.Hidden
            numOfGrommetsVertical.Visibility = Visibility.Hidden
            numOfGrommetsHorizontal.Visibility = Visibility.Hidden
            numOfGrommetsVerticalLabel.Visibility = Visibility.Hidden
            numOfGrommetsHorizontalLabel.Visibility = Visibility.Hidden

            ' Clears every side that is currently pressed before the stored sides are applied. The
            ' corners block clears its flag before calling updateGrommets, while the other blocks
            ' call it first and clear after, so each call sees a different flag value; keep these
            ' orders when changing it.
            If (grommetsInCornersPressed) Then
                grommetsInCornersPressed = False
                updateGrommets("grommetsInCorners")
                grommetsInCorners.Background = originalBackgroundButtonColor
            End If

            If grommetsInLeftPressed Then
                updateGrommets("grommetsInLeft")
                grommetsInLeftPressed = False
                grommetsInLeft.Background = originalBackgroundButtonColor
            End If

            If grommetsInRightPressed Then
                updateGrommets("grommetsInRight")
                grommetsInRightPressed = False
                grommetsInRight.Background = originalBackgroundButtonColor
            End If

            If grommetsInTopPressed Then
                updateGrommets("grommetsInTop")
                grommetsInTopPressed = False
                grommetsInTop.Background = originalBackgroundButtonColor
            End If

            If grommetsInBottomPressed Then
                updateGrommets("grommetsInBottom")
                grommetsInBottomPressed = False
                grommetsInBottom.Background = originalBackgroundButtonColor
            End If

            ' Re-presses each side stored as pressed: the flag is set, the button background turns
            ' white to show the pressed state, and updateGrommets is called with the button's
            ' name.
            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInCornersPressed", 1) Then
                grommetsInCornersPressed = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInCornersPressed", 1)
                grommetsInCorners.Background = Windows.Media.Brushes.White
                updateGrommets("grommetsInCorners")
            End If


            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInTopPressed", 1) Then
                grommetsInTopPressed = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInTopPressed", 1)
                grommetsInTop.Background = Windows.Media.Brushes.White
                updateGrommets("grommetsInTop")
            End If

            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInBottomPressed", 1) Then
                grommetsInBottomPressed = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInBottomPressed", 1)
                grommetsInBottom.Background = Windows.Media.Brushes.White
                updateGrommets("grommetsInBottom")
            End If

            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInLeftPressed", 1) Then
                grommetsInLeftPressed = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInLeftPressed", 1)
                grommetsInLeft.Background = Windows.Media.Brushes.White
                updateGrommets("grommetsInLeft")
            End If
            If CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInRightPressed", 1) Then
                grommetsInRightPressed = CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties.Item("grommetsInRightPressed", 1)
                grommetsInRight.Background = Windows.Media.Brushes.White
                updateGrommets("grommetsInRight")
            End If

            ' Both toggles end unchecked; each disable function runs before its checkbox is
            ' cleared, and only when it was checked.
            If EnableBorder.IsChecked Then
                disableBorderFunction()
                EnableBorder.IsChecked = False
            End If

            If EnableGrommets.IsChecked Then
                disableGrommetsFunction()
                EnableGrommets.IsChecked = False
            End If
        Else
            ' No stored settings, so the defaults go into every field.
            borderTypeComboBox.SelectedIndex = defaultBorderType
            borderSize.Text = defaultBorderSize
            grommetSize.Text = defaultGrommetSize
            marginFromPage.Text = defaultMarginSize
            ' When validateMinMarginValue rejects the default margin, maxMarginValue replaces it.
            If Not validateMinMarginValue() Then
                marginFromPage.Text = maxMarginValue
            End If

            grommetSpacingVertical.Text = defaultGrommetSpacingVertical
            grommetSpacingHorizontal.Text = defaultGrommetSpacingHorizontal
            numOfGrommetsVertical.Text = defaultNumOfGrommetsVertical
            numOfGrommetsHorizontal.Text = defaultNumOfGrommetsHorizontal

            ' Defaults always use the per-side mode.
            grommetsPerSideRadioFunction()

            grommetsPerSideRadio.IsChecked = True

            grommetSpacingVertical.Visibility = Visibility.Hidden
            grommetSpacingHorizontal.Visibility = Visibility.Hidden
            grommetSpacingVerticalLabel.Visibility = Visibility.Hidden
            grommetSpacingHorizontalLabel.Visibility = Visibility.Hidden
            grommetSpacingVerticalUnits.Visibility = Visibility.Hidden
            grommetSpacingHorizontalUnits.Visibility = Visibility.Hidden
            numOfGrommetsVertical.Visibility = Visibility.Hidden
            numOfGrommetsHorizontal.Visibility = Visibility.Hidden
            numOfGrommetsVerticalLabel.Visibility = Visibility.Hidden
            numOfGrommetsHorizontalLabel.Visibility = Visibility.Hidden

            ' By default only the corners are pressed: corners are switched on if off, and every
            ' other pressed side is cleared the same way as in the branch above.
            If Not grommetsInCornersPressed Then
                grommetsInCornersPressed = True
                updateGrommets("grommetsInCorners")
                grommetsInCorners.Background = Windows.Media.Brushes.White
            End If

            If grommetsInLeftPressed Then
                updateGrommets("grommetsInLeft")
                grommetsInLeftPressed = False
                grommetsInLeft.Background = originalBackgroundButtonColor
            End If

            If grommetsInRightPressed Then
                updateGrommets("grommetsInRight")
                grommetsInRightPressed = False
                grommetsInRight.Background = originalBackgroundButtonColor
            End If

            If grommetsInTopPressed Then
                updateGrommets("grommetsInTop")
                grommetsInTopPressed = False
                grommetsInTop.Background = originalBackgroundButtonColor
            End If

            If grommetsInBottomPressed Then
                updateGrommets("grommetsInBottom")
                grommetsInBottomPressed = False
                grommetsInBottom.Background = originalBackgroundButtonColor
            End If

            ' Nothing has been stretched, so the preview starts at zero offset.
            startPreviewWidth = 0
            startPreviewHeight = 0

            If EnableBorder.IsChecked Then
                disableBorderFunction()
                EnableBorder.IsChecked = False
            End If

            If EnableGrommets.IsChecked Then
                disableGrommetsFunction()
                EnableGrommets.IsChecked = False
            End If

        End If
        ' turnOKOnOff runs last, after every field and flag has its final value.
        CyrofenDraw.Optimization = False
        turnOKOnOff()
        Return True
    End Function

    ''' <summary>
    ''' True when the active mode's inputs are valid: per-side mode needs both grommet counts to
    ''' pass validateNumOfGrommets, spacing mode needs spacingVerticalValid and
    ''' spacingHorizontalValid. When neither radio is checked, or the inputs fail, the result is
    ''' False.
    ''' </summary>
    Public Function PersideSpacingValid() As Boolean
        If grommetsPerSideRadio.IsChecked Then
            ' And does not short-circuit, so both counts are validated even when the first fails.
            If (validateNumOfGrommets(numOfGrommetsVertical) And validateNumOfGrommets(numOfGrommetsHorizontal)) Then
                Return True
            End If

        End If
        ' Also reached when per-side mode is checked but its counts failed.
        If grommetsSpacingRadio.IsChecked Then
            If (spacingVerticalValid And spacingHorizontalValid) Then
                Return True
            End If

        End If
        Return False
    End Function
    ''' <summary>
    ''' True when at least one side of grommets is pressed, checked in the order corners, top,
    ''' bottom, left, right.
    ''' </summary>
    Public Function validGrommetsOn() As Boolean
        If grommetsInCornersPressed Then
            Return True
        ElseIf grommetsInTopPressed Then
            Return True
        ElseIf grommetsInBottomPressed Then
            Return True
        ElseIf grommetsInLeftPressed Then
            Return True
        ElseIf grommetsInRightPressed Then
            Return True
        End If
        ' Only the failing case touches the OK button: it is disabled here, while a True result
        ' leaves it as it is.
        DataSource.enableDisableOKBt(False)
        Return False
    End Function

End Class
End Namespace
