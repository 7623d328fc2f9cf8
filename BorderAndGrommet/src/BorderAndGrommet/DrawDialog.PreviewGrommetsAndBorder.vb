' Drives the dialog's preview of grommets and borders. updateGrommets checks the grommet counts or
' spacing and works out how many grommets go on each side. It then draws or clears Ellipse markers
' in the canvases for the corners, top, bottom, left and right. Each side's click handler calls it
' before flipping that side's pressed flag, so the flag it reads is the state before the click.
' The border code sizes borderOutline around previewImageHolder by the scaled border size. The
' border-type list picks no fill, a solid color chosen by the user, or mirrored or stretched
' copies of a temporary PNG image.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Shapes
Imports Cyrofen.Interop.VGCore
Imports System.IO
Imports System.Windows.Media.Imaging


Namespace BorderAndGrommet
Partial Public Class DrawDialog
    Inherits UserControl

#Region "Grommet & Border"

    ' Ensure the grommets settings has valid input

    Public Function updateGrommets(ByVal clickSource As String) As Boolean

        ' Every marker is drawn this many units wide and high, and each side holder's thickness is
        ' set to the same value.
        Dim sizeOfGrommet As Double

        ' IsChecked is a nullable Boolean, so this returns only when the box is explicitly
        ' unchecked. With a Nothing state the comparison is Nothing, the If does not run, and the
        ' method carries on.
        If EnableGrommets.IsChecked = Not True Then
            Return False
        End If

        ' If fields are not valid, then  abbort

        If grommetsPerSideRadio.IsChecked = True Then
            ' The Text values are converted to numbers implicitly, so a count that is no number
            ' returns first. The next return happens only when both sides are under 2, so one
            ' side under 2 still goes through.
            If Not IsNumeric(numOfGrommetsVertical.Text) Or Not IsNumeric(numOfGrommetsHorizontal.Text) Then Return (False)
            If numOfGrommetsVertical.Text < 2 And numOfGrommetsHorizontal.Text < 2 Then Return (False)

            ' The counts are stored in shared fields. The branches below read them later as the
            ' number of markers per side and as the sizes of the marker arrays.
            numGrommetsVertical = numOfGrommetsVertical.Text
            numGrommetsHorizontal = numOfGrommetsHorizontal.Text

        Else

            ' In spacing mode, both spacing boxes must pass validateDecimalNumber before any count
            ' is derived. If either fails, the method returns False further down and the preview
            ' is left as it was.
            If validateDecimalNumber(grommetSpacingVertical, True) = True And validateDecimalNumber(grommetSpacingHorizontal, True) = True Then

                ' On the page option, the page size is converted from inches into the document's
                ' ruler units. This keeps it in the same units as the typed spacing: the vertical
                ' count uses VUnits and the horizontal count uses HUnits.
                If sourceAreaPageRadio.IsChecked = True Then

                    ' Calucate numOfGrommets based on drop list selection
                    ' Page

                    numGrommetsVertical = numOfGrommetsBasedOnDistance(grommetSpacingVertical.Text, CyrofenDraw.ConvertUnits(CyrofenDraw.ActivePage.SizeHeight, cdrUnit.cdrInch, CyrofenDraw.ActiveDocument.Rulers.VUnits))
                    numGrommetsHorizontal = numOfGrommetsBasedOnDistance(grommetSpacingHorizontal.Text, CyrofenDraw.ConvertUnits(CyrofenDraw.ActivePage.SizeWidth, cdrUnit.cdrInch, CyrofenDraw.ActiveDocument.Rulers.HUnits))
                Else
                    ' Document

                    numGrommetsVertical = numOfGrommetsBasedOnDistance(grommetSpacingVertical.Text, CyrofenDraw.ConvertUnits(currentActiveSelection.SizeHeight, cdrUnit.cdrInch, CyrofenDraw.ActiveDocument.Rulers.VUnits))
                    numGrommetsHorizontal = numOfGrommetsBasedOnDistance(grommetSpacingHorizontal.Text, CyrofenDraw.ConvertUnits(currentActiveSelection.SizeWidth, cdrUnit.cdrInch, CyrofenDraw.ActiveDocument.Rulers.HUnits))

                End If

                ' Make sure the  numGrommetsVertical >= 2

                If numGrommetsVertical < 2 Then
                    ' The layout methods spread markers over numOfGrommets - 1 gaps, so a spacing
                    ' that yields fewer than two is shown in red. The result is recorded in
                    ' spacingVerticalValid.
                    grommetSpacingVertical.BorderBrush = Brushes.Red
                    grommetSpacingVertical.Foreground = Brushes.Red
                    spacingVerticalValid = False
                Else
                    spacingVerticalValid = True
                    grommetSpacingVertical.BorderBrush = Brushes.DarkGray
                    grommetSpacingVertical.Foreground = Brushes.Black
                End If

                ' Make sure the  numGrommetsHorizontal > = 2

                If numGrommetsHorizontal < 2 Then
                    ' Same check for the horizontal spacing. Its outcome goes into
                    ' spacingHorizontalValid.
                    grommetSpacingHorizontal.BorderBrush = Brushes.Red
                    grommetSpacingHorizontal.Foreground = Brushes.Red
                    spacingHorizontalValid = False
                Else
                    spacingHorizontalValid = True
                    grommetSpacingHorizontal.BorderBrush = Brushes.DarkGray
                    grommetSpacingHorizontal.Foreground = Brushes.Black
                End If

            Else
                Return (False)

            End If
        End If

        ' Nothing is drawn or cleared unless validateAll passes, so the markers already shown stay
        ' in place when it fails.
        If validateAll() = False Then
            Return False
        End If

        ' Calculat the size of the grommets based on height

        sizeOfGrommet = previewGrommetSize

        ' Each click handler calls updateGrommets before it toggles its pressed flag. So a flag
        ' that is still True here means the side is being switched off and its markers are
        ' removed.
        If clickSource = "grommetsInCorners" Then
            ' Coners

            If grommetsInCornersPressed = True Then

                removeGrommetMarkers(grommetsCornerTopLeftHolder)
                removeGrommetMarkers(grommetsCornerTopRightHolder)
                removeGrommetMarkers(grommetsCornerBottomLeftHolder)
                removeGrommetMarkers(grommetsCornerBottomRightHolder)

            Else

                ' Declared with upper bound 4, the array has five slots; addGrommetMarkersCorners
                ' fills slots 0 to 3. Each call of that method adds one marker to every corner
                ' holder, and here it is called after each holder is resized.
                Dim targetName(4) As System.Windows.Shapes.Ellipse

                grommetsCornerTopLeftHolder.Height = sizeOfGrommet
                grommetsCornerTopLeftHolder.Width = sizeOfGrommet

                addGrommetMarkersCorners(targetName, sizeOfGrommet)

                grommetsCornerTopRightHolder.Height = sizeOfGrommet
                grommetsCornerTopRightHolder.Width = sizeOfGrommet

                addGrommetMarkersCorners(targetName, sizeOfGrommet)

                grommetsCornerBottomLeftHolder.Height = sizeOfGrommet
                grommetsCornerBottomLeftHolder.Width = sizeOfGrommet


                addGrommetMarkersCorners(targetName, sizeOfGrommet)

                grommetsCornerBottomRightHolder.Height = sizeOfGrommet
                grommetsCornerBottomRightHolder.Width = sizeOfGrommet

                addGrommetMarkersCorners(targetName, sizeOfGrommet)


            End If

            Return True
        End If

        If clickSource = "grommetsInTop" Then

            ' Top Side

            If grommetsInTopPressed = True Then
                removeGrommetMarkers(grommetsTopHolder)

            Else

                ' A VB array declared with upper bound n has n + 1 slots. The layout loop fills
                ' slots 0 to n - 1. The top holder only needs to be one grommet high.
                Dim targetName(Me.numGrommetsHorizontal) As System.Windows.Shapes.Ellipse
                grommetsTopHolder.Height = sizeOfGrommet
                addGrommetMarkersHorisontal(grommetsTopHolder, targetName, Me.numGrommetsHorizontal, sizeOfGrommet)

            End If
            Return True

        End If

        If clickSource = "grommetsInBottom" Then
            ' Bottom Side
            If grommetsInBottomPressed = True Then
                removeGrommetMarkers(grommetsBottomHolder)

            Else
                Dim targetName(Me.numGrommetsHorizontal) As System.Windows.Shapes.Ellipse

                ' The bottom holder gets the same height and the same horizontal layout as the top
                ' one.
                grommetsBottomHolder.Height = sizeOfGrommet
                addGrommetMarkersHorisontal(grommetsBottomHolder, targetName, Me.numGrommetsHorizontal, sizeOfGrommet)

            End If
            Return True

        End If

        If clickSource = "grommetsInLeft" Then
            ' Left Side

            ' Vertical
            If grommetsInLeftPressed = True Then
                removeGrommetMarkers(grommetsLeftHolder)

            Else

                'Canvas are TOP-DOWN rendered so the logic is revrerse compared to normal app

                Dim targetName(numGrommetsVertical) As System.Windows.Shapes.Ellipse

                ' The side holders are sized in width, not height, because their markers run down
                ' the side.
                grommetsLeftHolder.Width = sizeOfGrommet
                addGrommetMarkersVertical(grommetsLeftHolder, targetName, Me.numGrommetsVertical, sizeOfGrommet)

            End If
            Return True

        End If

        If clickSource = "grommetsInRight" Then
            ' Right Side

            ' Vertical
            If grommetsInRightPressed = True Then
                removeGrommetMarkers(grommetsRightHolder)

            Else

                Dim targetName(numGrommetsVertical) As System.Windows.Shapes.Ellipse

                ' Same vertical layout for the right side, using numGrommetsVertical.
                grommetsRightHolder.Width = sizeOfGrommet
                addGrommetMarkersVertical(grommetsRightHolder, targetName, Me.numGrommetsVertical, sizeOfGrommet)

            End If
            Return True

        End If

        ' Cahnged input value
        ' update positions

        If grommetsInCornersPressed = True Then
            ' Any other clickSource reaches this point, such as the values passed from the border
            ' handlers. Every side whose flag is set is cleared and then rebuilt with the current
            ' counts and holder sizes, so markers are not added twice.
            removeGrommetMarkers(grommetsCornerTopLeftHolder)
            removeGrommetMarkers(grommetsCornerTopRightHolder)
            removeGrommetMarkers(grommetsCornerBottomLeftHolder)
            removeGrommetMarkers(grommetsCornerBottomRightHolder)

            Dim targetName(4) As System.Windows.Shapes.Ellipse

            grommetsCornerTopLeftHolder.Height = sizeOfGrommet
            grommetsCornerTopLeftHolder.Width = sizeOfGrommet

            addGrommetMarkersCorners(targetName, sizeOfGrommet)

            grommetsCornerTopRightHolder.Height = sizeOfGrommet
            grommetsCornerTopRightHolder.Width = sizeOfGrommet

            addGrommetMarkersCorners(targetName, sizeOfGrommet)

            grommetsCornerBottomLeftHolder.Height = sizeOfGrommet
            grommetsCornerBottomLeftHolder.Width = sizeOfGrommet


            addGrommetMarkersCorners(targetName, sizeOfGrommet)

            grommetsCornerBottomRightHolder.Height = sizeOfGrommet
            grommetsCornerBottomRightHolder.Width = sizeOfGrommet

            addGrommetMarkersCorners(targetName, sizeOfGrommet)
        End If


        ' The top side is redrawn with the recomputed horizontal count.
        If grommetsInTopPressed = True Then
            removeGrommetMarkers(grommetsTopHolder)
            Dim targetName(Me.numGrommetsHorizontal) As System.Windows.Shapes.Ellipse

            grommetsTopHolder.Height = sizeOfGrommet
            addGrommetMarkersHorisontal(grommetsTopHolder, targetName, Me.numGrommetsHorizontal, sizeOfGrommet)
        End If

        ' The left side is cleared and redrawn with the recomputed vertical count.
        If grommetsInLeftPressed = True Then
            removeGrommetMarkers(grommetsLeftHolder)

            Dim targetName(numGrommetsVertical) As System.Windows.Shapes.Ellipse

            grommetsLeftHolder.Width = sizeOfGrommet
            addGrommetMarkersVertical(grommetsLeftHolder, targetName, Me.numGrommetsVertical, sizeOfGrommet)

        End If

        If grommetsInBottomPressed = True Then
            removeGrommetMarkers(grommetsBottomHolder)
            Dim targetName(Me.numGrommetsHorizontal) As System.Windows.Shapes.Ellipse

            grommetsBottomHolder.Height = sizeOfGrommet
            addGrommetMarkersHorisontal(grommetsBottomHolder, targetName, Me.numGrommetsHorizontal, sizeOfGrommet)
        End If

        ' Right

        If grommetsInRightPressed = True Then
            removeGrommetMarkers(grommetsRightHolder)

            Dim targetName(numGrommetsVertical) As System.Windows.Shapes.Ellipse

            grommetsRightHolder.Width = sizeOfGrommet
            addGrommetMarkersVertical(grommetsRightHolder, targetName, Me.numGrommetsVertical, sizeOfGrommet)

        End If

        Return True
    End Function


    ''' <summary>
    ''' Removes every child of the canvas, so calling it on an empty holder has no effect. It always
    ''' returns True.
    ''' </summary>
    Public Function removeGrommetMarkers(ByVal target As Controls.Canvas) As Boolean

        target.Children.Clear()

        Return True
    End Function

    ''' <summary>
    ''' targetName needs at least four slots. One marker goes into each corner holder, in the order
    ''' top-left, top-right, bottom-left, bottom-right. FindResource throws if the grommetCenter or
    ''' GrommetOutline brush cannot be found.
    ''' </summary>
    Public Function addGrommetMarkersCorners(ByVal targetName() As System.Windows.Shapes.Ellipse, ByVal sizeOfGrommet As Double) As Boolean

        targetName(0) = New System.Windows.Shapes.Ellipse
        targetName(0).Fill = CType(FindResource("grommetCenter"), SolidColorBrush)
        targetName(0).Stroke = CType(FindResource("GrommetOutline"), SolidColorBrush)
        targetName(0).Height = sizeOfGrommet
        targetName(0).Width = sizeOfGrommet
        targetName(0).Visibility = Visibility.Visible
        grommetsCornerTopLeftHolder.Children.Add(targetName(0))

        targetName(1) = New System.Windows.Shapes.Ellipse
        targetName(1).Fill = CType(FindResource("grommetCenter"), SolidColorBrush)
        targetName(1).Stroke = CType(FindResource("GrommetOutline"), SolidColorBrush)
        targetName(1).Height = sizeOfGrommet
        targetName(1).Width = sizeOfGrommet
        targetName(1).Visibility = Visibility.Visible

        grommetsCornerTopRightHolder.Children.Add(targetName(1))

        targetName(2) = New System.Windows.Shapes.Ellipse
        targetName(2).Fill = CType(FindResource("grommetCenter"), SolidColorBrush)
        targetName(2).Stroke = CType(FindResource("GrommetOutline"), SolidColorBrush)
        targetName(2).Height = sizeOfGrommet
        targetName(2).Width = sizeOfGrommet
        targetName(2).Visibility = Visibility.Visible
        grommetsCornerBottomLeftHolder.Children.Add(targetName(2))

        targetName(3) = New System.Windows.Shapes.Ellipse
        targetName(3).Fill = CType(FindResource("grommetCenter"), SolidColorBrush)
        targetName(3).Stroke = CType(FindResource("GrommetOutline"), SolidColorBrush)
        targetName(3).Height = sizeOfGrommet
        targetName(3).Width = sizeOfGrommet
        targetName(3).Visibility = Visibility.Visible
        grommetsCornerBottomRightHolder.Children.Add(targetName(3))

        Return True
    End Function

    ''' <summary>
    ''' Spreads numOfGrommets markers down the canvas, moving each one down through its top margin.
    ''' For example, a height of 300, size 10, previewMarginValue 5 and five grommets give a gap of
    ''' (300 - 10 - 10) / 4 = 70, so the markers sit at 0, 70, 140, 210 and 280.
    ''' </summary>
    Public Function addGrommetMarkersVertical(ByVal target As Controls.Canvas, ByVal targetName() As System.Windows.Shapes.Ellipse, ByVal numOfGrommets As Integer, ByVal sizeOfGrommet As Double) As Boolean

        Dim gapBetweenGrommets As Double

        ' The height comes from the bordered outline when grommets sit in the border, and from the
        ' image otherwise. ActualHeight is the size after layout, so it is 0 until the control has
        ' been measured.
        If grommetsInBorder.IsChecked = True Then
            gapBetweenGrommets = (borderOutline.ActualHeight - sizeOfGrommet - (previewMarginValue * 2)) / (numOfGrommets - 1)

        Else
            gapBetweenGrommets = (previewImageHolder.ActualHeight - sizeOfGrommet - (previewMarginValue * 2)) / (numOfGrommets - 1)

        End If
        ' singe grommets holder align
        ' canvas holders are top-down aligned 
        For count As Integer = 0 To numOfGrommets - 1
            targetName(count) = New System.Windows.Shapes.Ellipse
            targetName(count).Fill = CType(FindResource("grommetCenter"), SolidColorBrush)
            targetName(count).Stroke = CType(FindResource("GrommetOutline"), SolidColorBrush)
            targetName(count).Height = sizeOfGrommet
            targetName(count).Width = sizeOfGrommet
            targetName(count).Visibility = Visibility.Visible
            ' Only the top margin changes from one marker to the next. Marker count sits at
            ' gapBetweenGrommets times count below the holder's top edge.
            targetName(count).Margin = New Thickness(0, (gapBetweenGrommets * count), 0, 0)  'left,top,right,bottom
            target.Children.Add(targetName(count))

        Next

        Return True
    End Function

    ''' <summary>
    ''' The horizontal version of the vertical layout, moving markers across through the left
    ''' margin. A width of 400, size 10, margin 5 and four grommets give (400 - 10 - 10) / 3 ≈
    ''' 126.67, so the markers sit at 0, 126.67, 253.33 and 380.
    ''' </summary>
    Public Function addGrommetMarkersHorisontal(ByVal target As Controls.Canvas, ByVal targetName() As System.Windows.Shapes.Ellipse, ByVal numOfGrommets As Integer, ByVal sizeOfGrommet As Double) As Boolean

        Dim gapBetweenGrommets As Double


        If grommetsInBorder.IsChecked = True Then
            ' The width of borderOutline is used when grommets sit in the border, and the image
            ' width otherwise.
            gapBetweenGrommets = (borderOutline.ActualWidth - sizeOfGrommet - (previewMarginValue * 2)) / (numOfGrommets - 1)

        Else
            gapBetweenGrommets = (previewImageHolder.ActualWidth - sizeOfGrommet - (previewMarginValue * 2)) / (numOfGrommets - 1)

        End If

        ' singe grommets holder align
        ' canvas holders are top-down aligned 
        For count As Integer = 0 To numOfGrommets - 1
            targetName(count) = New System.Windows.Shapes.Ellipse
            targetName(count).Fill = CType(FindResource("grommetCenter"), SolidColorBrush)
            targetName(count).Stroke = CType(FindResource("GrommetOutline"), SolidColorBrush)
            targetName(count).Height = sizeOfGrommet
            targetName(count).Width = sizeOfGrommet
            targetName(count).Visibility = Visibility.Visible
            ' align to bottom
            targetName(count).VerticalAlignment = VerticalAlignment.Bottom
            ' Each marker is moved right by the gap times its index, and stays bottom-aligned in
            ' the holder.
            targetName(count).Margin = New Thickness((gapBetweenGrommets * count), 0, 0, 0)  'left,top,right,bottom
            target.Children.Add(targetName(count))

        Next

        Return True
    End Function

    ''' <summary>
    ''' updateGrommets must run before the flag flips, because it reads the old flag to choose
    ''' between removing and adding markers. A white background marks the side as on, and the stored
    ''' original color marks it as off.
    ''' </summary>
    Private Sub grommetsInCorners_Click(sender As Object, e As RoutedEventArgs)
        updateGrommets("grommetsInCorners")

        If grommetsInCornersPressed = True Then
            grommetsInCorners.Background = originalBackgroundButtonColor

            grommetsInCornersPressed = False
        Else
            grommetsInCorners.Background = Brushes.White
            grommetsInCornersPressed = True

        End If

        ' Runs after the flag changes, so validGrommetsOn sees the new state.
        validGrommetsOn()
    End Sub

    ''' <summary>
    ''' Same toggle pattern for the top side.
    ''' </summary>
    Private Sub grommetsInTop_Click(sender As Object, e As RoutedEventArgs)
        updateGrommets("grommetsInTop")

        If grommetsInTopPressed = True Then

            grommetsInTop.Background = originalBackgroundButtonColor

            grommetsInTopPressed = False
        Else
            grommetsInTop.Background = Brushes.White
            grommetsInTopPressed = True
        End If

        validGrommetsOn()
    End Sub

    ''' <summary>
    ''' Same toggle pattern for the bottom side.
    ''' </summary>
    Private Sub grommetsInBottom_Click(sender As Object, e As RoutedEventArgs)
        updateGrommets("grommetsInBottom")


        If grommetsInBottomPressed = True Then
            grommetsInBottom.Background = originalBackgroundButtonColor

            grommetsInBottomPressed = False
        Else
            grommetsInBottom.Background = Brushes.White
            grommetsInBottomPressed = True
        End If

        validGrommetsOn()
    End Sub

    ''' <summary>
    ''' Same toggle pattern for the left side.
    ''' </summary>
    Private Sub grommetsInLeft_Click(sender As Object, e As RoutedEventArgs)
        updateGrommets("grommetsInLeft")


        ' Vertical
        If grommetsInLeftPressed = True Then
            grommetsInLeft.Background = originalBackgroundButtonColor
            grommetsInLeftPressed = False

        Else

            grommetsInLeft.Background = Brushes.White
            grommetsInLeftPressed = True
        End If

        validGrommetsOn()
    End Sub

    ''' <summary>
    ''' Same toggle pattern for the right side.
    ''' </summary>
    Private Sub grommetsInRight_Click(sender As Object, e As RoutedEventArgs)
        updateGrommets("grommetsInRight")


        ' Right Side

        ' Vertical
        If grommetsInRightPressed = True Then
            grommetsInRight.Background = originalBackgroundButtonColor
            grommetsInRightPressed = False

        Else

            grommetsInRight.Background = Brushes.White
            grommetsInRightPressed = True
        End If

        validGrommetsOn()
    End Sub

#Region "Border Code"

    ''' <summary>
    ''' Makes sure borderSize has a value, then scales it by calculatedRatio into preview units. It
    ''' grows borderOutline by that amount on every side and enables the border controls. For
    ''' example, a border size of 2 with a ratio of 20 gives 40, so a 300 × 200 image gets a 380 ×
    ''' 280 outline.
    ''' </summary>
    Public Function EnableBorderFunction() As Boolean


        ' make sure there is a value in the borderSize
        ' shoul allways be, but check

        If validateDecimalNumber(borderSize, False) = False Then


            ' If field is not vaild, than set default
            borderSize.Text = defaultBorderSize
        End If

        ' An empty box also falls back to defaultBorderSize, so the multiplication below always
        ' has text to convert.
        If borderSize.Text.Length < 1 Then
            borderSize.Text = defaultBorderSize

        End If


        ' The Text is converted to a number implicitly here, so it must already hold a valid
        ' decimal.
        previewborderSize = borderSize.Text * calculatedRatio

        ' Handles drawings as well - Makes everything higher.
        borderOutline.Height = previewImageHolder.ActualHeight + (previewborderSize * 2)
        borderOutline.Width = previewImageHolder.ActualWidth + (previewborderSize * 2)

        ' Enable Border


        borderSize.IsEnabled = True
        borderTypeComboBox.IsEnabled = True

        ' The option to place grommets in the border is only enabled again while grommets are on.
        ' disableBorderFunction turns it off.
        If EnableGrommets.IsChecked Then    ' Restore Grommets
            grommetsInBorder.IsEnabled = True
        End If

        ' Show color

        If borderTypeComboBox.SelectedIndex = 1 Then
            Dim AnotherBrush As SolidColorBrush

            AnotherBrush = New BrushConverter().ConvertFrom(borderColorHex)

            borderOutline.Fill = AnotherBrush
        Else
            borderOutline.Fill = Nothing

        End If

        showPreviewPageSize()

        borderContainer.Visibility = Visibility.Visible

        ' Indexes 2 and 3 draw the border from copies of the image. So the tiles are regenerated
        ' and borderContainer is sized to the same enlarged outline.
        If borderTypeComboBox.SelectedIndex = 3 Or borderTypeComboBox.SelectedIndex = 2 Then

            generatePreviewMirrorStretch()


            borderContainer.Height = (previewImageHolder.ActualHeight + (previewborderSize * 2))
            borderContainer.Width = (previewImageHolder.ActualWidth + (previewborderSize * 2))


        End If

        ' The OK state is refreshed after the border changes. Grommet validity is refreshed only
        ' when grommets are on.
        turnOKOnOff()

        If EnableGrommets.IsChecked Then
            validGrommetsOn()
        End If

        Return True

    End Function

    Private Sub Enableborder_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableBorder.Checked

        EnableBorderFunction()

    End Sub

    ''' <summary>
    ''' Makes sure borderSize still has a value and shrinks borderOutline back to the image size. It
    ''' then disables the border controls and takes grommets out of the border, since there is no
    ''' border left to hold them.
    ''' </summary>
    Public Function disableBorderFunction() As Boolean

        ' make sure there is a value in the borderSize
        ' shoul allways be, but check

        If validateDecimalNumber(borderSize, False) = False Then
            ' If field is not vaild, than set default
            borderSize.Text = defaultBorderSize
        End If

        If borderSize.Text.Length < 1 Then
            borderSize.Text = defaultBorderSize

        End If

        ' Handles drawings as well - Makes everything higher.
        borderOutline.Height = previewImageHolder.ActualHeight
        borderOutline.Width = previewImageHolder.ActualWidth

        borderSize.IsEnabled = False
        borderTypeComboBox.IsEnabled = False


        ' Need to disable grommet inside border if grommets inside border
        If grommetsInBorder.IsChecked = True Then
            ' Setting IsChecked from code raises Unchecked, so grommetsInborder_Unchecked resizes
            ' grommetsHolder to the image and redraws once. The call below then redraws the
            ' pressed sides again.
            grommetsInBorder.IsChecked = False
            updateGrommets("Enableborder_Unchecked")
        End If

        ' Need to recalculate grommets if grommets outside border
        If grommetsInBorder.IsEnabled = True Then
            ' The option is disabled while the border is off. EnableBorderFunction turns it back
            ' on only when grommets are on.
            grommetsInBorder.IsEnabled = False
        End If

        showPreviewPageSize()

        ' Hidden keeps the container's layout space while the border is not shown.
        borderContainer.Visibility = Visibility.Hidden
        turnOKOnOff()

        validGrommetsOn()

        Return (True)
    End Function

    Private Sub Enableborder_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles EnableBorder.Unchecked

        disableBorderFunction()

    End Sub

    ''' <summary>
    ''' Loads one of two temporary PNG files into an Image control: the selection image when
    ''' SelectionIsValid is True, and the full image otherwise. The control is sized to match
    ''' previewImageHolder, and Uniform stretch keeps the image's aspect ratio.
    ''' </summary>
    Public Function loadBorderImage(ByVal targetGridHolder As Controls.Image) As Boolean

        Dim previewBitmap As BitmapImage = New BitmapImage()
        Dim myStream As New MemoryStream

        If SelectionIsValid = True Then
            myStream = createStream(System.IO.Path.GetTempPath + "imageSelection.png")
        Else
            myStream = createStream(System.IO.Path.GetTempPath + "image.png")
        End If

        ' The stream is rewound so that BitmapImage decodes it from the first byte.
        myStream.Seek(0, SeekOrigin.Begin)
        myStream.Position = 0

        previewBitmap.BeginInit()
        previewBitmap.StreamSource = myStream
        ' With OnLoad, the image is decoded fully during EndInit and keeps no link to the stream
        ' afterwards.
        previewBitmap.CacheOption = BitmapCacheOption.OnLoad
        previewBitmap.EndInit()

        targetGridHolder.Source = previewBitmap
        targetGridHolder.Stretch = System.Windows.Media.Stretch.Uniform


        ' Set with and height
        targetGridHolder.Width = previewImageHolder.ActualWidth
        targetGridHolder.Height = previewImageHolder.ActualHeight

        Return True
    End Function

    ' Assign image to all aspects
    Public Function generatePreviewMirrorStretch() As Boolean

        ' All eight border holders get the same image. Only the transforms below make the sides
        ' and corners differ.
        loadBorderImage(borderLeftImageHolder)
        loadBorderImage(borderRightImageHolder)
        loadBorderImage(borderTopImageHolder)
        loadBorderImage(borderBottomImageHolder)
        loadBorderImage(borderTopLeftImageHolder)
        loadBorderImage(borderTopRightImageHolder)
        loadBorderImage(borderBottomLeftImageHolder)
        loadBorderImage(borderBottomRightImageHolder)

        ' Mirror Border

        If borderTypeComboBox.SelectedIndex = 2 Then

            ' For index 2, each side is flipped across its outward axis and scaled fifteen times
            ' along it. The corners are flipped and scaled on both axes.
            borderLeftImageHolder.RenderTransform = New ScaleTransform(-15, 1)
            borderRightImageHolder.RenderTransform = New ScaleTransform(-15, 1)
            borderTopImageHolder.RenderTransform = New ScaleTransform(1, -15)
            borderBottomImageHolder.RenderTransform = New ScaleTransform(1, -15)
            borderTopLeftImageHolder.RenderTransform = New ScaleTransform(-15, -15)
            borderTopRightImageHolder.RenderTransform = New ScaleTransform(-15, -15)
            borderBottomLeftImageHolder.RenderTransform = New ScaleTransform(-15, -15)
            borderBottomRightImageHolder.RenderTransform = New ScaleTransform(-15, -15)
        End If

        If borderTypeComboBox.SelectedIndex = 3 Then

            ' For index 3, the image is only mirrored, with no scaling: the sides flip on one axis
            ' and the corners flip on both.
            borderLeftImageHolder.RenderTransform = New ScaleTransform(-1, 1)
            borderRightImageHolder.RenderTransform = New ScaleTransform(-1, 1)
            borderTopImageHolder.RenderTransform = New ScaleTransform(1, -1)
            borderBottomImageHolder.RenderTransform = New ScaleTransform(1, -1)
            borderTopLeftImageHolder.RenderTransform = New ScaleTransform(-1, -1)
            borderTopRightImageHolder.RenderTransform = New ScaleTransform(-1, -1)
            borderBottomLeftImageHolder.RenderTransform = New ScaleTransform(-1, -1)
            borderBottomRightImageHolder.RenderTransform = New ScaleTransform(-1, -1)

        End If

        Return True

    End Function


    ''' <summary>
    ''' Shows or hides the eight image parts of the border together. Hidden, unlike Collapsed, keeps
    ''' their layout space.
    ''' </summary>
    Public Function showHideMirrorAndStretchBorders(ByVal show As Boolean) As Boolean

        If show = True Then

            borderLeft.Visibility = Visibility.Visible
            borderRight.Visibility = Visibility.Visible
            borderTop.Visibility = Visibility.Visible
            borderBottom.Visibility = Visibility.Visible
            borderTopLeft.Visibility = Visibility.Visible
            borderTopRight.Visibility = Visibility.Visible
            borderBottomLeft.Visibility = Visibility.Visible
            borderBottomRight.Visibility = Visibility.Visible

        Else

            borderLeft.Visibility = Visibility.Hidden
            borderRight.Visibility = Visibility.Hidden
            borderTop.Visibility = Visibility.Hidden
            borderBottom.Visibility = Visibility.Hidden
            borderTopLeft.Visibility = Visibility.Hidden
            borderTopRight.Visibility = Visibility.Hidden
            borderBottomLeft.Visibility = Visibility.Hidden
            borderBottomRight.Visibility = Visibility.Hidden

        End If

        Return True

    End Function
    ''' <summary>
    ''' DropDownClosed fires even when the selection did not change, so the chosen index is handled
    ''' again each time. With index 1, that means the color dialog opens again.
    ''' </summary>
    Private Sub borderTypeComboBox_DropDownClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles borderTypeComboBox.DropDownClosed


        If borderTypeComboBox.SelectedIndex = 0 Then

            borderOutline.Fill = Nothing
            borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(9)
            ' Index 0 means no border fill, so the image border parts are hidden.
            showHideMirrorAndStretchBorders(False)

        ElseIf borderTypeComboBox.SelectedIndex = 1 Then  ' Thin sold line

            Dim pickedColor As Cyrofen.Interop.VGCore.Color = CyrofenDraw.CreateColor(Nothing)
            Dim dialogCheck As Boolean

            showHideMirrorAndStretchBorders(False)
            ' The host's color dialog is shown. Only a True result applies the color; any other
            ' result sets the list back to index 0.
            dialogCheck = pickedColor.UserAssignEx(0)

            If dialogCheck = True Then

                pickedColor.SetName(Border_and_Grommet_title(0))

                ' Make it visible
                Dim AnotherBrush As SolidColorBrush = New BrushConverter().ConvertFrom(pickedColor.HexValue)

                ' Store hex value for simple reapply
                borderColorHex = pickedColor.HexValue

                borderOutline.Fill = AnotherBrush

                ' The picked color object is kept in myNewColor alongside the hex string in
                ' borderColorHex.
                myNewColor = pickedColor
                ' If OK
                borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(10)


            Else
                borderTypeComboBox.SelectedIndex = 0
                borderOutline.Fill = Nothing
                borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(9)

            End If

        ElseIf borderTypeComboBox.SelectedIndex = 2 Then
            ' Thick Mirror Border  - Padded

            borderOutline.Fill = Nothing
            borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(11)

            ' Stretch - Enable stretch function
            showHideMirrorAndStretchBorders(True)
            ' The tiles are regenerated and borderContainer is sized to the outline's measured
            ' size.
            generatePreviewMirrorStretch()
            borderContainer.Height = borderOutline.ActualHeight
            borderContainer.Width = borderOutline.ActualWidth

        ElseIf borderTypeComboBox.SelectedIndex = 3 Then
            ' Thick Mirror Border
            borderOutline.Fill = Nothing
            showHideMirrorAndStretchBorders(True)
            borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(12)

            ' Stretch - Enable stretch function
            generatePreviewMirrorStretch()
            ' As with index 2, the container is sized to the outline after the tiles are rebuilt.
            borderContainer.Height = borderOutline.ActualHeight
            borderContainer.Width = borderOutline.ActualWidth

        Else
            borderOutline.Fill = Nothing
        End If


    End Sub


    ''' <summary>
    ''' grommetsHolder is sized to the bordered outline minus the margin on both sides. The
    ''' clickSource matches none of the single-side branches, so updateGrommets redraws every
    ''' pressed side using the outline's size.
    ''' </summary>
    Private Sub grommetsInborder_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles grommetsInBorder.Checked

        ' move it under border

        grommetsHolder.Height = borderOutline.ActualHeight - (previewMarginValue * 2)
        grommetsHolder.Width = borderOutline.ActualWidth - (previewMarginValue * 2)

        updateGrommets("grommetsInborder")

    End Sub

    Private Sub grommetsInborder_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles grommetsInBorder.Unchecked

        ' This reverses the Checked handler: grommetsHolder goes back to the image size, and every
        ' pressed side is redrawn against previewImageHolder.
        grommetsHolder.Height = previewImageHolder.ActualHeight - (previewMarginValue * 2)
        grommetsHolder.Width = previewImageHolder.ActualWidth - (previewMarginValue * 2)

        updateGrommets("grommetsInborder")

    End Sub

#End Region

#End Region


End Class

End Namespace
