Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Cyrofen.Interop.VGCore
Namespace BorderAndGrommet
Partial Public Class DrawDialog
    Inherits System.Windows.Controls.UserControl

#Region "Dialog and data initialization"

    ''' <summary>
    ''' Sets the OK button and returns the same state. A border alone needs only a positive border
    ''' size. Grommets need a grommet size, a margin and valid per-side spacing. With neither
    ''' enabled, OK stays off.
    ''' </summary>
    Public Function validateAll() As Boolean
        'wrote this massive If statement out to debug it, probably uncessary to check both parts of the default scenario, but I need to spend time dealing with squashing real bugs and/or adding new functionality
        If (EnableBorder.IsChecked = True) Then
            If (EnableGrommets.IsChecked = True) Then
                ' A border that is enabled must be larger than zero even when grommets are also
                ' on, and a margin that marginFromPageValid rejects keeps OK off here too.
                If validateDecimalNumber(grommetSize, True) And validateDecimalNumber(marginFromPage, False) And PersideSpacingValid() And validateDecimalNumber(borderSize, False) AndAlso CDbl(borderSize.Text) > 0 Then
                    If marginFromPageValid = False Then
                        DataSource.enableDisableOKBt(False)
                        marginFromPage.BorderBrush = Brushes.Red
                        marginFromPage.Foreground = Brushes.Red
                        Return False
                    End If
                    DataSource.enableDisableOKBt(True)
                    Return True
                Else
                    DataSource.enableDisableOKBt(False)
                    Return False
                End If

            Else
                If validateDecimalNumber(borderSize, False) AndAlso CDbl(borderSize.Text) > 0 Then
                    DataSource.enableDisableOKBt(True)
                    Return True
                Else
                    DataSource.enableDisableOKBt(False)
                    Return False
                End If
            End If
        Else
            If (EnableGrommets.IsChecked = True) Then
                If (EnableBorder.IsChecked = True) Then
                    If validateDecimalNumber(grommetSize, True) And validateDecimalNumber(marginFromPage, False) And PersideSpacingValid() And validateDecimalNumber(borderSize, False) Then
                        ' Even when every field parses, a margin that marginFromPageValid rejects
                        ' keeps OK off and marks the margin box red.
                        If marginFromPageValid = False Then
                            DataSource.enableDisableOKBt(False)
                            marginFromPage.BorderBrush = Brushes.Red
                            marginFromPage.Foreground = Brushes.Red
                            Return False
                        Else
                            DataSource.enableDisableOKBt(True)
                            Return True
                        End If
                    Else
                        DataSource.enableDisableOKBt(False)
                        Return False
                    End If
                Else
                    ' With no border, the border size box is not checked at all, so leftover text
                    ' there cannot block OK.
                    If validateDecimalNumber(grommetSize, True) And validateDecimalNumber(marginFromPage, False) And PersideSpacingValid() Then
                        If marginFromPageValid = False Then
                            DataSource.enableDisableOKBt(False)
                            marginFromPage.BorderBrush = Brushes.Red
                            marginFromPage.Foreground = Brushes.Red
                            Return False
                        Else
                            DataSource.enableDisableOKBt(True)
                            Return True
                        End If
                    Else
                        DataSource.enableDisableOKBt(False)
                        Return False
                    End If
                End If
            Else
                DataSource.enableDisableOKBt(False)
                Return False

            End If
        End If

    End Function

    ''' <summary>
    ''' Re-runs validateAll, which already sets the button, and then sets it again to the same
    ''' state.
    ''' </summary>
    Public Function turnOKOnOff() As Boolean
        'If I have enabled all of the features, but they are false, then the OK should be turned off.  This should be the way to flag this off if no grommets and no border...
        If validateAll() Then
            'possibly this belongs somewhere else, but seems important to make the OK visible again if the ENTER button is hit, and validation is there.
            DataSource.enableDisableOKBt(True)

        Else
            ' maybe this belongs somewhere else, but since it checks the current value constantly by running validate...It seems fine here, it does what it says it does.
            DataSource.enableDisableOKBt(False)

        End If
        ' Always True, so the result says nothing about validity. Call validateAll for that.
        Return True
    End Function

    Private Sub GridDialog_KeyDown(sender As Object, e As KeyEventArgs) Handles GridDialog.KeyDown
        If e.Key = Key.Enter Then
            'function here is blank...This might be something worked on at Cyrofen in the past.  Should I leave this here blank? I seem to remember this routine committing the dialog data.
            If DataSource.OKButtonEnabled Then
            End If

        End If
    End Sub

    ''' <summary>
    ''' Switches the dialog to spacing mode by hiding the count fields and showing the spacing
    ''' fields. The preview is redrawn, but the OK state is not recomputed here.
    ''' </summary>
    Public Function grommetsSpacingRadioFunction() As Boolean
        'old code, made when radio buttons controlled layout of dialog.  I Guess these are being used by other parts of the code, too, so it must still be good.


        numOfGrommetsVertical.IsEnabled = False
        numOfGrommetsHorizontal.IsEnabled = False
        numOfGrommetsVertical.Visibility = Visibility.Hidden
        numOfGrommetsHorizontal.Visibility = Visibility.Hidden
        numOfGrommetsVerticalLabel.Visibility = Visibility.Hidden
        numOfGrommetsHorizontalLabel.Visibility = Visibility.Hidden

        grommetSpacingVertical.IsEnabled = True
        grommetSpacingVertical.Visibility = Visibility.Visible
        grommetSpacingVerticalLabel.Visibility = Visibility.Visible
        grommetSpacingVerticalUnits.Visibility = Visibility.Visible


        grommetSpacingHorizontal.IsEnabled = True
        grommetSpacingHorizontal.Visibility = Visibility.Visible
        grommetSpacingHorizontalLabel.Visibility = Visibility.Visible
        grommetSpacingHorizontalUnits.Visibility = Visibility.Visible


        updateGrommets("grommetsSpacingRadioFunction")

        Return True
    End Function

    Public Function grommetsPerSideRadioFunction() As Boolean
        grommetSpacingVertical.IsEnabled = False
        grommetSpacingVertical.Visibility = Visibility.Hidden
        grommetSpacingVerticalLabel.Visibility = Visibility.Hidden
        grommetSpacingVerticalUnits.Visibility = Visibility.Hidden


        grommetSpacingHorizontal.IsEnabled = False
        grommetSpacingHorizontal.Visibility = Visibility.Hidden
        grommetSpacingHorizontalLabel.Visibility = Visibility.Hidden
        grommetSpacingHorizontalUnits.Visibility = Visibility.Hidden


        numOfGrommetsVertical.IsEnabled = True
        numOfGrommetsHorizontal.IsEnabled = True
        numOfGrommetsVertical.Visibility = Visibility.Visible
        numOfGrommetsHorizontal.Visibility = Visibility.Visible
        numOfGrommetsVerticalLabel.Visibility = Visibility.Visible
        numOfGrommetsHorizontalLabel.Visibility = Visibility.Visible
        ' The ifs are nested so that CDbl only sees text that already passed validation. VB's And
        ' evaluates both sides and would not skip it. Counts of zero or less do not redraw the
        ' preview.
        If validateDecimalNumber(numOfGrommetsVertical, False) And validateDecimalNumber(numOfGrommetsHorizontal, False) Then
            If CDbl(numOfGrommetsVertical.Text) > 0 And CDbl(numOfGrommetsHorizontal.Text) > 0 Then
                updateGrommets("grommetsPerSideRadioFunction")
            End If
        End If

        ' The OK state is refreshed even when the preview was not redrawn, so invalid counts still
        ' turn OK off.
        turnOKOnOff()
        Return True
    End Function

    Private Sub grommetsPerSideRadio_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        grommetsPerSideRadioFunction()
    End Sub

    Private Sub grommetsSpacingRadio_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        grommetsSpacingRadioFunction()
    End Sub

    ''' <summary>
    ''' Returns how many grommets fit along one side, counting one at each end, with spacing
    ''' measured centre to centre. distanceNative must be greater than zero, or the division below
    ''' has no finite result for CInt.
    ''' </summary>
    Public Function numOfGrommetsBasedOnDistance(distanceNative As Double, pageSideSize As Double) As Integer
        'note this is not working exactly yet...
        'takes size of distance between each gromment, and a pageSide size, then returns how many grommets can fit, assuming one on each end.
        'gromment spacing is defined as distance from center to center

        Dim numOfGrommetsTotal As Integer = 0
        Dim numOfSpacings As Integer = 0
        Dim outerMargin As Double = 0
        Dim borderSizeNative As Double = 0
        Dim pageSideRealSize As Double = 0

        If validateDecimalNumber(marginFromPage, False) Then
            ' Margin is typed in the document's horizontal ruler units and converted to inches,
            ' then doubled for both ends of the side. Text that fails validation counts as no
            ' margin. pageSideSize and distanceNative are therefore taken to be in inches.
            outerMargin = CyrofenDraw.ConvertUnits(CDbl(marginFromPage.Text), CyrofenDraw.ActiveDocument.Rulers.HUnits, cdrUnit.cdrInch) * 2
        End If
        If grommetsInBorder.IsChecked Then
            If validateDecimalNumber(borderSize, False) Then
                ' When grommets sit in the border, the border width is added back on both ends, so
                ' the usable side grows rather than shrinks.
                borderSizeNative = CyrofenDraw.ConvertUnits(CDbl(borderSize.Text), CyrofenDraw.ActiveDocument.Rulers.HUnits, cdrUnit.cdrInch) * 2
            End If
        End If
        ' For example, a 24 in side with a 0.5 in margin and no border gives 24 + 0 - 1 = 23 in.
        pageSideRealSize = pageSideSize + borderSizeNative - outerMargin
        ' A usable length shorter than one spacing fits no pair of grommets, so the result is 0.
        If pageSideRealSize < distanceNative Then
            Return numOfGrommetsTotal
        End If
        ' CInt rounds to the nearest whole number, with halves going to the even one. With 23 in
        ' and 6 in spacing, 3.83 becomes 4 intervals, so the real gap is 23 / 4 = 5.75 in. 2.5
        ' becomes 2.
        numOfSpacings = CInt(pageSideRealSize / distanceNative)

        ' A quotient below 1.5 rounds to 1: one spacing fits, so two grommets, one at each end.
        If numOfSpacings < 1 Then
            Return numOfGrommetsTotal
        End If
        ' The +1 adds the grommet at the starting end, so 4 intervals give 5 grommets.
        numOfGrommetsTotal = numOfSpacings + 1

        Return numOfGrommetsTotal
    End Function

    ''' <summary>
    ''' Count edits are ignored while grommets are disabled. Otherwise the preview is redrawn only
    ''' for a valid count, and the OK state is refreshed.
    ''' </summary>
    Private Sub numOfGrommetsVertical_TextChanged(sender As Object, e As TextChangedEventArgs)
        If EnableGrommets.IsChecked = True Then
            If validateNumOfGrommets(numOfGrommetsVertical) Then
                updateGrommets("numOfGrommetsVertical")
            End If
            turnOKOnOff()
        End If
    End Sub

    Private Sub numOfGrommetsHorizontal_TextChanged(sender As Object, e As TextChangedEventArgs)
        If EnableGrommets.IsChecked = True Then
            If validateNumOfGrommets(numOfGrommetsHorizontal) Then
                updateGrommets("numOfGrommetsHorizontal")

            End If
            turnOKOnOff()
        End If
    End Sub

    ''' <summary>
    ''' Spacing edits redraw the preview but do not refresh the OK state.
    ''' </summary>
    Private Sub grommetSpacingVertical_TextChanged(sender As Object, e As TextChangedEventArgs)
        If EnableGrommets.IsChecked = True Then
            If validateDecimalNumber(grommetSpacingVertical, True) Then
                updateGrommets("grommetSpacingVertical")
            End If
        End If
    End Sub

    Private Sub grommetSpacingHorizontal_TextChanged(sender As Object, e As TextChangedEventArgs)
        If EnableGrommets.IsChecked = True Then
            If validateDecimalNumber(grommetSpacingHorizontal, False) Then
                updateGrommets("grommetSpacingHorizontal")
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
