' Builds preview bitmaps of the active page or of the current selection and loads them into the
' dialog, sets measurement units and default values, and switches the grommet controls on and off.
' For each pass, a temporary rectangle is drawn over the area, given a factor-1 magnify lens,
' frozen and exported as a PNG to the temp folder. The pass is wrapped in a command group that is
' undone afterwards. A preview request runs bw_DoWork, then bw_RunWorkerCompleted, then
' showpreview. When runSelectionPreview is also set, showpreview sets processSelectionPreview and
' starts a second worker pass, whose completion calls setSelectionReady. calculatedRatio, set by
' calculateRatio, scales ruler-unit sizes to preview size in enableGrommetsFunction.
Imports System
Imports System.IO
Imports System.Xaml
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32
Imports Cyrofen.Interop.VGCore
Imports System.ComponentModel
Namespace BorderAndGrommet
Partial Public Class DrawDialog
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Runs on the BackgroundWorker's thread, so every UI update goes through Me.Dispatcher.Invoke.
    ''' processSelectionPreview chooses the pass: False exports the whole page to image.png, True
    ''' exports the current selection to imageSelection.png.
    ''' </summary>
    Private Sub bw_DoWork(sender As Object, _
  e As DoWorkEventArgs)
        ' A cancellation requested before the worker starts skips both passes, and
        ' bw_RunWorkerCompleted then sees e.Cancelled.
        If (bw.CancellationPending = True) Then
            e.Cancel = True
        Else
            'pozadinski prostor za crtanje  multithreading
            Dim tmpRect As Shape

            If processSelectionPreview = False Then
                ' Everything drawn in this pass, including the temporary layer and the layer move,
                ' falls inside one command group so that the Undo call at the end acts on it as a
                ' whole.
                CyrofenDraw.ActiveDocument.BeginCommandGroup(Border_and_Grommet_title(0))
                'page preview
                Dim tmpLayer As Layer = CyrofenDraw.ActivePage.CreateLayer("TempLayer")
                ' Activating the new layer makes CyrofenDraw.ActiveLayer, used by CreateRectangle
                ' below, point at it.
                tmpLayer.Activate()
                If (bw.CancellationPending = True) Then
                    e.Cancel = True
                Else
                    ' The values passed through the page pass are 10, 10, 20, 10, 10, 10 and 20,
                    ' 90 in all, followed after the export by a call with 0 and True.
                    Me.Dispatcher.Invoke(Function() showProgressInUI(10, False))
                End If
                Dim x As Integer
                ' Walks the layers from last to first, skipping guide layers. Any layer whose name
                ' matches Border_and_Grommet_title(3) is moved above the temporary layer, so its
                ' shapes sit above the lens rather than beneath it.
                For x = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
                    If CyrofenDraw.ActivePage.Layers(x).IsGuidesLayer = True Then
                        Continue For
                    ElseIf CyrofenDraw.ActivePage.Layers(x).Name = Border_and_Grommet_title(3) Then
                        CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).MoveAbove(tmpLayer)
                    End If
                Next
                If (bw.CancellationPending = True) Then
                    e.Cancel = True
                Else
                    Me.Dispatcher.Invoke(Function() showProgressInUI(10, False))
                End If
                ' Optimization is held True while the shapes are built and exported, and set back
                ' to False afterwards. The error path in bw_RunWorkerCompleted resets it as well.
                CyrofenDraw.Optimization = True
                ' The rectangle covers the page shifted by the preview origin. Arguments are left,
                ' top, right, bottom. For example, with startPreviewWidth 0, startPreviewHeight 0
                ' and a native page of 8.5 by 11, it spans 0, 11, 8.5, 0.
                tmpRect = CyrofenDraw.ActiveLayer.CreateRectangle(startPreviewWidth, _
                                                          (pageSizeHeightNative + startPreviewHeight), _
                                                          (pageSizeWidthNative + startPreviewWidth), _
                                                          startPreviewHeight, 0, 0, 0, 0)
                If (bw.CancellationPending = True) Then
                    e.Cancel = True
                Else
                    Me.Dispatcher.Invoke(Function() showProgressInUI(20, False))
                End If
                tmpRect.Fill.ApplyNoFill()
                If (bw.CancellationPending = True) Then
                    e.Cancel = True
                Else
                    Me.Dispatcher.Invoke(Function() showProgressInUI(10, False))
                End If
                tmpRect.Outline.SetNoOutline()

                If (bw.CancellationPending = True) Then
                    e.Cancel = True
                Else
                    Me.Dispatcher.Invoke(Function() showProgressInUI(10, False))
                End If
                ' A factor-1 magnify lens shows what lies beneath the invisible rectangle without
                ' scaling. Freezing it keeps that view as static content, which the export of the
                ' current selection then writes out.
                Dim effectLens As EffectLens = tmpRect.CreateLens(cdrLensType.cdrLensMagnify, 1).Lens
                effectLens.RemoveFace = False
                effectLens.Freeze()
                effectLens = Nothing

                If (bw.CancellationPending = True) Then
                    e.Cancel = True
                Else
                    Me.Dispatcher.Invoke(Function() showProgressInUI(10, False))
                End If

                ' The PNG goes to a fixed name in the temp folder, and showpreview(True) reads it
                ' back from there.
                CyrofenDraw.ActiveDocument.ExportBitmap(Path.GetTempPath() & "image.png", cdrFilter.cdrPNG, _
                                      cdrExportRange.cdrSelection, cdrImageType.cdrRGBColorImage, 0, 0, 25, 25, cdrAntiAliasingType.cdrNoAntiAliasing, _
                                      False, False, False, False, cdrCompressionType.cdrCompressionJPEG).Finish()
                CyrofenDraw.Optimization = False
                If (bw.CancellationPending = True) Then
                    e.Cancel = True
                Else
                    Me.Dispatcher.Invoke(Function() showProgressInUI(20, False))
                End If
                ' The rectangle is deleted before the group closes, so nothing from the preview is
                ' left once the group is undone.
                tmpRect.Delete()
                ' The call with True is made after the export but before the command group is
                ' closed and undone.
                Me.Dispatcher.Invoke(Function() showProgressInUI(0, True))
                CyrofenDraw.ActiveDocument.EndCommandGroup()
                CyrofenDraw.ActiveDocument.Undo(0)
            Else
                ' The selection pass uses the bounds cached in
                ' currentActiveSelectionLeft/Top/Right/Bottom rather than the page size, and it
                ' does not add a temporary layer.
                CyrofenDraw.ActiveDocument.BeginCommandGroup(Border_and_Grommet_title(0))

                CyrofenDraw.Optimization = True

                Dim tempWhiteRectangle As Shape
                ' The white rectangle gives the selection an opaque backdrop inside the lens
                ' capture.
                tempWhiteRectangle = CyrofenDraw.ActiveLayer.CreateRectangle(currentActiveSelectionLeft, currentActiveSelectionTop, currentActiveSelectionRight, currentActiveSelectionBottom, 0, 0, 0, 0)
                tempWhiteRectangle.Fill.UniformColor.RGBAssign(255, 255, 255)
                tempWhiteRectangle.Outline.SetNoOutline()
                ' Moves the selection in front of the white rectangle, so the lens sees the
                ' selection over white.
                currentActiveSelection.OrderFrontOf(tempWhiteRectangle)

                tmpRect = CyrofenDraw.ActiveLayer.CreateRectangle(currentActiveSelectionLeft, currentActiveSelectionTop, currentActiveSelectionRight, currentActiveSelectionBottom, 0, 0, 0, 0)
                tmpRect.Fill.ApplyNoFill()
                tmpRect.Outline.SetNoOutline()
                Dim effectLens As EffectLens = tmpRect.CreateLens(cdrLensType.cdrLensMagnify, 1).Lens
                effectLens.RemoveFace = False
                effectLens.Freeze()
                effectLens = Nothing
                ' The white backdrop is removed only after the lens is frozen, when the capture
                ' already contains it.
                tempWhiteRectangle.Delete()
                CyrofenDraw.ActiveDocument.ExportBitmap(Path.GetTempPath() & "imageSelection.png", cdrFilter.cdrPNG,
                                          cdrExportRange.cdrSelection, cdrImageType.cdrRGBColorImage, 0, 0, 25, 25, cdrAntiAliasingType.cdrNoAntiAliasing,
                                          False, False, False, False, cdrCompressionType.cdrCompressionJPEG).Finish()
                CyrofenDraw.Optimization = False

                tmpRect.Delete()
                CyrofenDraw.ActiveDocument.EndCommandGroup()
                CyrofenDraw.ActiveDocument.Undo(0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Called through the Dispatcher from bw_RunWorkerCompleted when the selection pass ends.
    ''' selectionIsReady is what later lets showpreview enable both source radios. Always returns
    ''' True, so it can be used as a Function lambda.
    ''' </summary>
    Public Function setSelectionReady() As Boolean
        sourceAreaSelectionRadio.IsEnabled = True
        selectionIsReady = True
        Return True
    End Function

    ''' <summary>
    ''' Only asks the worker to stop when it is running. bw_DoWork reads the request through
    ''' CancellationPending.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, _
       ByVal e As RoutedEventArgs)
        If (bw.IsBusy = True) Then
            bw.CancelAsync()
        End If
    End Sub
    ''' <summary>
    ''' Runs once the worker finishes. A cancelled run does nothing here, so the preview image and
    ''' the request flags stay as they were.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, _
  ByVal e As RunWorkerCompletedEventArgs)
        If (e.Cancelled = True) Then
        ElseIf Not (e.Error Is Nothing) Then
            ' A failed export still closes and undoes its command group, and the error is shown.
            CyrofenDraw.Optimization = False
            CyrofenDraw.ActiveDocument.EndCommandGroup()
            CyrofenDraw.ActiveDocument.Undo(0)
            MessageBox.Show(e.Error.Message)
        Else
            ' Both page branches call showpreview(True). showpreview itself reads
            ' runSelectionPreview and decides whether to start the selection pass.
            If runPagePreview = True And runSelectionPreview = True Then
                Me.Dispatcher.Invoke(Function() showpreview(True))
                'After page preview is shown, goes to selection preview
            ElseIf runPagePreview = True Then
                Me.Dispatcher.Invoke(Function() showpreview(True))
            Else
                ' Reaching this branch means the selection pass has finished, so the selection
                ' source is enabled and the request is cleared. Cancelled and failed runs leave
                ' both as they are.
                Me.Dispatcher.Invoke(Function() setSelectionReady())
                ' Cleared after setSelectionReady, so a later completion cannot repeat the
                ' selection step.
                runSelectionPreview = False
            End If
        End If
    End Sub
    Private Sub bw_ProgressChanged(ByVal sender As Object,
      ByVal e As ProgressChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Loads one of the two temp PNGs into previewImageHolder and refreshes the source radios and
    ''' the selection size. It also starts the selection pass when a page preview was requested
    ''' together with a selection preview.
    ''' </summary>
    Public Function showpreview(ByVal page As Boolean) As Boolean
        Dim bitmap As New BitmapImage
        Dim tmpStream As New MemoryStream

        ' Border and grommet overlays are switched off each time a preview loads. Setting
        ' EnableGrommets.IsChecked to False also raises EnableGrommets_Unchecked, which calls
        ' disableGrommetsFunction as well.
        If EnableBorder.IsChecked = True Then
            EnableBorder.IsChecked = False
            disableBorderFunction()
        End If
        If EnableGrommets.IsChecked = True Then
            EnableGrommets.IsChecked = False 'Disable grommets when runing preview of image
            disableGrommetsFunction()
        End If

        ' page = True reads the page export and False reads the selection export, matching the
        ' names used by bw_DoWork.
        If page = True Then
            tmpStream = createStream(Path.GetTempPath() & "image.png")
        Else
            tmpStream = createStream(Path.GetTempPath() & "imageSelection.png")
        End If

        ' createStream leaves the position at the end of the copied data, so it must be rewound
        ' before BitmapImage reads it.
        tmpStream.Seek(0, SeekOrigin.Begin)
        tmpStream.Position = 0

        With bitmap
            .BeginInit()
            .StreamSource = tmpStream
            ' OnLoad decodes the whole image during EndInit, so the bitmap does not depend on the
            ' stream afterwards.
            .CacheOption = BitmapCacheOption.OnLoad
            .EndInit()
        End With

        previewImageHolder.Source = bitmap
        previewImageHolder.Stretch = Stretch.Uniform
        GridDialog.Cursor = Cursors.Arrow

        ' With an active selection, the radios are enabled only once the selection pass has
        ' finished, when selectionIsReady is set. With no selection, both are disabled.
        If Not (currentActiveSelection Is Nothing) Then
            If selectionIsReady = True Then
                sourceAreaPageRadio.IsEnabled = True
                sourceAreaSelectionRadio.IsEnabled = True
            End If
        Else
            sourceAreaPageRadio.IsEnabled = False
            sourceAreaSelectionRadio.IsEnabled = False
        End If
        ' The selection's size is read in inches and converted to each ruler's unit. For example,
        ' a selection 2 inches wide shown on millimetre rulers gives actualPageSizeWidth 50.8.
        If (SelectionIsValid = True) Then
            actualPageSizeWidth = CyrofenDraw.ConvertUnits(currentActiveSelection.SizeWidth, cdrUnit.cdrInch, CyrofenDraw.ActiveDocument.Rulers.HUnits)
            actualPageSizeHeight = CyrofenDraw.ConvertUnits(currentActiveSelection.SizeHeight, cdrUnit.cdrInch, CyrofenDraw.ActiveDocument.Rulers.VUnits)
        End If

        ' runPagePreview is cleared first, so the completion of the selection pass falls through
        ' to the setSelectionReady branch in bw_RunWorkerCompleted.
        If runPagePreview = True Then
            runPagePreview = False
            If runSelectionPreview = True Then
                If (bw.IsBusy <> True) Then
                    processSelectionPreview = True
                    bw.RunWorkerAsync()
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Chooses the unit label and the default sizes from the horizontal ruler unit. Inch uses
    ''' Border_and_Grommet_units(0), millimetre uses (3) and centimetre uses (1). It then writes the
    ''' defaults into the combo box and text fields.
    ''' </summary>
    Public Function setDocUnits() As Boolean
        ' The three matching branches leave the document and rulers unchanged. Only the fallback
        ' branches store the Original* values and change units.
        If CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrInch Then

            currentMeasurementUnit = Border_and_Grommet_units(0)
            borderSizeUnits.Content = Border_and_Grommet_units(0)
            grommetSizeUnits.Content = Border_and_Grommet_units(0)
            marginFromPageUnits.Content = Border_and_Grommet_units(0)
            grommetSpacingVerticalUnits.Content = Border_and_Grommet_units(0)
            grommetSpacingHorizontalUnits.Content = Border_and_Grommet_units(0)

            defaultBorderType = 0
            defaultBorderSize = 1.25
            defaultGrommetSize = 0.25
            defaultMarginSize = 1.25
            defaultGrommetSpacingVertical = 3.0
            defaultGrommetSpacingHorizontal = 3.0
            defaultNumOfGrommetsVertical = 3
            defaultNumOfGrommetsHorizontal = 3

        ElseIf CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrMillimeter Then

            currentMeasurementUnit = Border_and_Grommet_units(3)
            borderSizeUnits.Content = Border_and_Grommet_units(3)
            grommetSizeUnits.Content = Border_and_Grommet_units(3)
            marginFromPageUnits.Content = Border_and_Grommet_units(3)
            grommetSpacingVerticalUnits.Content = Border_and_Grommet_units(3)
            grommetSpacingHorizontalUnits.Content = Border_and_Grommet_units(3)

            defaultBorderType = 0
            defaultBorderSize = 30.0
            defaultGrommetSize = 6.0
            defaultMarginSize = 30.0
            defaultGrommetSpacingVertical = 100.0
            defaultGrommetSpacingHorizontal = 100.0
            defaultNumOfGrommetsVertical = 3
            defaultNumOfGrommetsHorizontal = 3

        ElseIf CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrCentimeter Then

            currentMeasurementUnit = Border_and_Grommet_units(1)
            borderSizeUnits.Content = Border_and_Grommet_units(1)
            grommetSizeUnits.Content = Border_and_Grommet_units(1)
            marginFromPageUnits.Content = Border_and_Grommet_units(1)
            grommetSpacingVerticalUnits.Content = Border_and_Grommet_units(1)
            grommetSpacingHorizontalUnits.Content = Border_and_Grommet_units(1)

            defaultBorderType = 0
            defaultBorderSize = 3
            defaultGrommetSize = 0.6
            defaultMarginSize = 3
            defaultGrommetSpacingVertical = 10.0
            defaultGrommetSpacingHorizontal = 10.0
            defaultNumOfGrommetsVertical = 3
            defaultNumOfGrommetsHorizontal = 3
        ElseIf (CyrofenDraw.UILanguage = cdrTextLanguage.cdrEnglishUS) Then

            ' For example, a document on some other ruler unit with a US English UI ends up with
            ' inch rulers, the label Border_and_Grommet_units(0) and a border default of 1.25.
            OriginalDocumentUnits = CyrofenDraw.ActiveDocument.Unit
            OriginalDocumentRulerH = CyrofenDraw.ActiveDocument.Rulers.HUnits
            OriginalDocumentRulerV = CyrofenDraw.ActiveDocument.Rulers.VUnits
            ' Rulers that are not inch, millimetre or centimetre are switched to inches for a US
            ' English UI and to millimetres otherwise. After this every branch in calculateRatio
            ' can match.
            CyrofenDraw.ActiveDocument.Unit = cdrUnit.cdrInch
            CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrInch
            CyrofenDraw.ActiveDocument.Rulers.VUnits = cdrUnit.cdrInch

            currentMeasurementUnit = Border_and_Grommet_units(0)
            borderSizeUnits.Content = Border_and_Grommet_units(0)
            grommetSizeUnits.Content = Border_and_Grommet_units(0)
            marginFromPageUnits.Content = Border_and_Grommet_units(0)
            grommetSpacingVerticalUnits.Content = Border_and_Grommet_units(0)
            grommetSpacingHorizontalUnits.Content = Border_and_Grommet_units(0)

            defaultBorderType = 0
            defaultBorderSize = 1.25
            defaultGrommetSize = 0.25
            defaultMarginSize = 1.25
            defaultGrommetSpacingVertical = 3.0
            defaultGrommetSpacingHorizontal = 3.0
            defaultNumOfGrommetsVertical = 3
            defaultNumOfGrommetsHorizontal = 3

        Else

            OriginalDocumentUnits = CyrofenDraw.ActiveDocument.Unit
            OriginalDocumentRulerH = CyrofenDraw.ActiveDocument.Rulers.HUnits
            OriginalDocumentRulerV = CyrofenDraw.ActiveDocument.Rulers.VUnits
            ' The document unit stays inches, the unit that page and selection sizes are read in.
            CyrofenDraw.ActiveDocument.Unit = cdrUnit.cdrInch
            CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrMillimeter
            CyrofenDraw.ActiveDocument.Rulers.VUnits = cdrUnit.cdrMillimeter

            currentMeasurementUnit = Border_and_Grommet_units(3)
            borderSizeUnits.Content = Border_and_Grommet_units(3)
            grommetSizeUnits.Content = Border_and_Grommet_units(3)
            marginFromPageUnits.Content = Border_and_Grommet_units(3)
            grommetSpacingVerticalUnits.Content = Border_and_Grommet_units(3)
            grommetSpacingHorizontalUnits.Content = Border_and_Grommet_units(3)

            defaultBorderType = 0
            defaultBorderSize = 30.0
            defaultGrommetSize = 6.0
            defaultMarginSize = 30.0
            defaultGrommetSpacingVertical = 100.0
            defaultGrommetSpacingHorizontal = 100.0
            defaultNumOfGrommetsVertical = 3
            defaultNumOfGrommetsHorizontal = 3

        End If

        ' The defaults are Double and Integer values assigned straight to Text properties, so they
        ' are converted to strings here.
        borderTypeComboBox.SelectedIndex = defaultBorderType

        borderSize.Text = defaultBorderSize
        grommetSize.Text = defaultGrommetSize
        marginFromPage.Text = defaultMarginSize
        grommetSpacingVertical.Text = defaultGrommetSpacingVertical
        grommetSpacingHorizontal.Text = defaultGrommetSpacingHorizontal
        numOfGrommetsVertical.Text = defaultNumOfGrommetsVertical
        numOfGrommetsHorizontal.Text = defaultNumOfGrommetsHorizontal

        Return True
    End Function

    ''' <summary>
    ''' pageSize is taken in inches and converted to the ruler unit, so the result maps a ruler-unit
    ''' length to preview size. For example, previewSize 400 and a 10-inch page on millimetre rulers
    ''' give 400 / 254 ≈ 1.575, so a 30 mm margin becomes about 47.2.
    ''' </summary>
    Public Function calculateRatio(ByVal previewSize As Double, ByVal pageSize As Double) As Boolean
        ' Any other ruler unit leaves calculatedRatio at its previous value. setDocUnits limits
        ' rulers to these three units.
        If CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrInch Then
            calculatedRatio = previewSize / (pageSize)
        ElseIf CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrMillimeter Then
            calculatedRatio = previewSize / (CyrofenDraw.ConvertUnits(pageSize, cdrUnit.cdrInch, cdrUnit.cdrMillimeter))
        ElseIf CyrofenDraw.ActiveDocument.Rulers.HUnits = cdrUnit.cdrCentimeter Then
            calculatedRatio = previewSize / (CyrofenDraw.ConvertUnits(pageSize, cdrUnit.cdrInch, cdrUnit.cdrCentimeter))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Performs the same lens capture as bw_DoWork, synchronously, for arbitrary bounds and an
    ''' output path. Unlike bw_DoWork, it opens no command group and does not touch Optimization.
    ''' selectionTrue picks the white-backdrop selection capture over the temporary-layer page
    ''' capture.
    ''' </summary>
    Public Function createTmpFile(ByVal Left As Double, ByVal Top As Double, ByVal Right As Double, ByVal Bottom As Double, ByVal tmpFilePath As String, ByVal selectionTrue As Boolean) As Boolean
        Dim tmpRect As Shape
        If selectionTrue = True Then
            Dim tempWhiteRectangle As Shape
            tempWhiteRectangle = CyrofenDraw.ActiveLayer.CreateRectangle(Left, Top, Right, Bottom, 0, 0, 0, 0)
            tempWhiteRectangle.Fill.UniformColor.RGBAssign(255, 255, 255)
            tempWhiteRectangle.Outline.SetNoOutline()
            ' The white rectangle must exist behind the selection before the lens is created, and
            ' it is deleted only after Freeze.
            currentActiveSelection.OrderFrontOf(tempWhiteRectangle)

            tmpRect = CyrofenDraw.ActiveLayer.CreateRectangle(Left, Top, Right, Bottom, 0, 0, 0, 0)
            tmpRect.Fill.ApplyNoFill()
            tmpRect.Outline.SetNoOutline()
            Dim effectLens As EffectLens = tmpRect.CreateLens(cdrLensType.cdrLensMagnify, 1).Lens
            effectLens.RemoveFace = False
            effectLens.Freeze()
            effectLens = Nothing
            tempWhiteRectangle.Delete()
            CyrofenDraw.ActiveDocument.ExportBitmap(tmpFilePath, cdrFilter.cdrPNG, _
                                  cdrExportRange.cdrSelection, cdrImageType.cdrRGBColorImage, 0, 0, 25, 25, cdrAntiAliasingType.cdrNoAntiAliasing, _
                                  False, False, False, False, cdrCompressionType.cdrCompressionJPEG).Finish()
            tmpRect.Delete()
        Else
            ' The temporary layer is created and activated first, so the rectangle below lands on
            ' it and the matching named layer can be moved above it.
            Dim tmpLayer As Layer = CyrofenDraw.ActivePage.CreateLayer("TempLayer")
            tmpLayer.Activate()
            Dim x As Integer
            For x = CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
                If CyrofenDraw.ActivePage.Layers(x).IsGuidesLayer = True Then
                    Continue For
                ElseIf CyrofenDraw.ActivePage.Layers(x).Name = Border_and_Grommet_title(3) Then
                    CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).MoveAbove(tmpLayer)
                End If
            Next

            tmpRect = CyrofenDraw.ActiveLayer.CreateRectangle(Left, Top, Right, Bottom, 0, 0, 0, 0)

            tmpRect.Fill.ApplyNoFill()
            tmpRect.Outline.SetNoOutline()

            Dim effectLens As EffectLens = tmpRect.CreateLens(cdrLensType.cdrLensMagnify, 1).Lens
            effectLens.RemoveFace = False
            effectLens.Freeze()
            effectLens = Nothing

            CyrofenDraw.ActiveDocument.ExportBitmap(tmpFilePath, cdrFilter.cdrPNG, _
                                  cdrExportRange.cdrSelection, cdrImageType.cdrRGBColorImage, 0, 0, 25, 25, cdrAntiAliasingType.cdrNoAntiAliasing, _
                                  False, False, False, False, cdrCompressionType.cdrCompressionJPEG).Finish()
            tmpRect.Delete()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the whole file into memory and closes it, so the PNG is not held open when a later
    ''' export writes the same path. FileMode.Open throws if the file does not exist. The returned
    ''' stream is left at its end.
    ''' </summary>
    Public Function createStream(ByVal filePath As String) As MemoryStream
        Dim tmpFile As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read)

        Dim tmpStream As New MemoryStream

        tmpFile.CopyTo(tmpStream)

        tmpFile.Close()
        Return tmpStream
    End Function

    ''' <summary>
    ''' Lays out the grommet overlay from the current fields. It picks per-side or spacing mode,
    ''' scales the margin and grommet size by calculatedRatio, sizes grommetsHolder to the preview
    ''' minus the margin, and enables the grommet inputs. It then redraws, rechecks OK and
    ''' validates.
    ''' </summary>
    Public Function enableGrommetsFunction() As Boolean
        If (grommetsPerSideRadio.IsChecked = True) Then
            grommetsPerSideRadioFunction()
        Else
            grommetsSpacingRadioFunction()
        End If

        ' CDbl throws on non-numeric text. EnableGrommets_Checked validates the fields before this
        ' runs.
        previewMarginValue = CDbl(marginFromPage.Text) * calculatedRatio

        ' Uses the larger page dimension. When it exceeds 48, the preview grommet is doubled. For
        ' example, with ratio 2 and grommetSize 0.25, a page 60 tall gives 1.0, while a page 40
        ' tall gives 0.5.
        If CyrofenDraw.ActivePage.SizeHeight > CyrofenDraw.ActivePage.SizeWidth Then
            If CyrofenDraw.ActivePage.SizeHeight > 48 Then
                previewGrommetSize = CDbl(grommetSize.Text) * calculatedRatio * 2
            Else
                previewGrommetSize = CDbl(grommetSize.Text) * calculatedRatio
            End If
        Else
            If CyrofenDraw.ActivePage.SizeWidth > 48 Then
                previewGrommetSize = CDbl(grommetSize.Text) * calculatedRatio * 2
            Else
                previewGrommetSize = CDbl(grommetSize.Text) * calculatedRatio
            End If
        End If

        ' The margin is removed from both sides. For example, a 400 by 300 preview with
        ' previewMarginValue 10 gives a holder of 380 by 280.
        grommetsHolder.Height = previewImageHolder.ActualHeight - previewMarginValue * 2
        grommetsHolder.Width = previewImageHolder.ActualWidth - previewMarginValue * 2

        ' Grommets inside the border can only be chosen while the border is on.
        ' disableGrommetsFunction turns this option off again.
        If EnableBorder.IsChecked = True Then
            grommetsInBorder.IsEnabled = True
        End If

        grommetSize.IsEnabled = True
        marginFromPage.IsEnabled = True
        grommetsInCorners.IsEnabled = True
        grommetsInTop.IsEnabled = True
        grommetsInBottom.IsEnabled = True
        grommetsInLeft.IsEnabled = True
        grommetsInRight.IsEnabled = True
        grommetsPerSideRadio.IsEnabled = True
        grommetsSpacingRadio.IsEnabled = True
        grommetSpacingVertical.IsEnabled = True
        grommetSpacingHorizontal.IsEnabled = True
        numOfGrommetsVertical.IsEnabled = True
        numOfGrommetsHorizontal.IsEnabled = True
        grommetsHolder.Visibility = Windows.Visibility.Visible

        ' The holder size and the enabled inputs must be in place before updateGrommets,
        ' turnOKOnOff and validGrommetsOn run.
        updateGrommets("EnableGrommetsChecked")
        turnOKOnOff()
        validGrommetsOn()
        Return True
    End Function
    ''' <summary>
    ''' Makes sure the fields are usable before enableGrommetsFunction parses them. Invalid fields
    ''' are reset to presets, and a margin failing validateMinMarginValue is set to 90% of
    ''' maxMarginValue, rounded to 2 places away from zero. For example, 3.456 becomes 3.11.
    ''' </summary>
    Private Sub EnableGrommets_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles EnableGrommets.Checked
        If validateAll() = False Then
            resetToPresets()
            If validateMinMarginValue() = False Then
                marginFromPage.Text = Math.Round(maxMarginValue * 0.9, 2, MidpointRounding.AwayFromZero)
            End If
            ' Checked is set again after resetToPresets, so the checkbox ends in the checked
            ' state.
            EnableGrommets.IsChecked = True
        Else
            If validateMinMarginValue() = False Then
                marginFromPage.Text = Math.Round(maxMarginValue * 0.9, 2, MidpointRounding.AwayFromZero)
            End If
        End If
        enableGrommetsFunction()
    End Sub
    ''' <summary>
    ''' Clears and disables the border-grommet option, disables every grommet input and hides the
    ''' overlay. Hidden keeps the overlay's layout space.
    ''' </summary>
    Public Function disableGrommetsFunction() As Boolean
        If (grommetsInBorder.IsChecked = True) Then
            grommetsInBorder.IsChecked = False
        End If
        If (grommetsInBorder.IsEnabled = True) Then
            grommetsInBorder.IsEnabled = False
        End If

        grommetSize.IsEnabled = False
        marginFromPage.IsEnabled = False
        ' OrElse skips validateMinMarginValue when the text is not numeric. Either case restores
        ' the default margin and its normal styling, and marks it valid before turnOKOnOff runs,
        ' so a disabled field is not left flagged as invalid.
        If Not IsNumeric(marginFromPage.Text) OrElse (validateMinMarginValue() = False) Then
            marginFromPage.Text = defaultMarginSize
            marginFromPage.BorderBrush = Brushes.DarkGray
            marginFromPage.Foreground = Brushes.Black
            marginFromPageValid = True
        End If
        grommetsInCorners.IsEnabled = False
        grommetsInTop.IsEnabled = False
        grommetsInBottom.IsEnabled = False
        grommetsInLeft.IsEnabled = False
        grommetsInRight.IsEnabled = False
        grommetsPerSideRadio.IsEnabled = False
        grommetsSpacingRadio.IsEnabled = False
        grommetSpacingVertical.IsEnabled = False
        grommetSpacingHorizontal.IsEnabled = False
        numOfGrommetsVertical.IsEnabled = False
        numOfGrommetsHorizontal.IsEnabled = False
        grommetsHolder.Visibility = Windows.Visibility.Hidden


        turnOKOnOff()
        Return True
    End Function
    ''' <summary>
    ''' Shares its work with showpreview, which calls disableGrommetsFunction directly when it
    ''' unchecks grommets.
    ''' </summary>
    Private Sub EnableGrommets_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles EnableGrommets.Unchecked
        disableGrommetsFunction()
    End Sub


End Class
End Namespace
