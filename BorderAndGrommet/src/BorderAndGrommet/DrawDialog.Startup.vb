' Sets up a WPF user control that drives a border-and-grommet dialog over a CyrofenDraw document,
' restores settings saved on the page, and sizes a live preview. The constructor calls initUILang
' and setDocUnits, labels the controls from the string lists, then looks for a layer named
' Border_and_Grommet_title(3). If that layer reports pageProcessed, saved values come in through
' loadSavedFileInfo; otherwise the active page is measured and the corner grommet button is
' pressed. It then records the current selection's bounds, picks a preview scale from the longer
' side, and starts the background worker. The two source-area radio handlers re-measure from the
' page or from the recorded selection and redraw, and showProgressInUI moves the load bar until
' completion hides it.
Imports System
Imports System.ComponentModel

Namespace BorderAndGrommet
Partial Public Class DrawDialog
    Inherits System.Windows.Controls.UserControl

    Public OriginalDocumentUnits As Cyrofen.Interop.VGCore.cdrUnit = Cyrofen.Interop.VGCore.cdrUnit.cdrTenthMicron
    Public OriginalDocumentRulerH As Cyrofen.Interop.VGCore.cdrUnit = Cyrofen.Interop.VGCore.cdrUnit.cdrTenthMicron
    Public OriginalDocumentRulerV As Cyrofen.Interop.VGCore.cdrUnit = Cyrofen.Interop.VGCore.cdrUnit.cdrTenthMicron
    ''' <summary>
    ''' Toggle state of the five placement buttons; wherever this code sets one to True, it also
    ''' paints that button's background white. The fields keep False unless the constructor or
    ''' loadSavedFileInfo sets them.
    ''' </summary>
    Public grommetsInCornersPressed As Boolean = False
    Public grommetsInTopPressed As Boolean = False
    Public grommetsInBottomPressed As Boolean = False
    Public grommetsInLeftPressed As Boolean = False
    Public grommetsInRightPressed As Boolean = False
    ''' <summary>
    ''' The constructor replaces this empty brush with one parsed from an ARGB string.
    ''' </summary>
    Public originalBackgroundButtonColor As New System.Windows.Media.SolidColorBrush()

    ''' <summary>
    ''' Width and height of the measured source area (page or selection), converted to the
    ''' document's horizontal and vertical ruler units; showPreviewPageSize displays these.
    ''' </summary>
    Public actualPageSizeHeight As Double = 0.0#
    Public actualPageSizeWidth As Double = 0.0#
    ''' <summary>
    ''' Source-area size in the units the code treats as inches (page SizeWidth/SizeHeight are
    ''' converted from cdrInch). The constructor passes these to calculateRatio.
    ''' </summary>
    Public pageSizeHeightNative As Double = 0.0#
    Public pageSizeWidthNative As Double = 0.0#
    ''' <summary>
    ''' Offset, in inches, of the original area inside a page that has since grown; half the size
    ''' difference, or 0 when the whole page is used.
    ''' </summary>
    Public startPreviewWidth As Double = 0.0#
    Public startPreviewHeight As Double = 0.0#
    Public borderColorHex As String = "#000000"
    Public calculatedRatio As Double = 30
    Public currentMeasurementUnit As String = ""


    Public previewborderSize As Double = 2
    Public previewGrommetSize As Double = 0.25
    Public previewMarginValue As Double = 2
    ''' <summary>
    ''' These are the preview extents passed to calculateRatio for the longer side: 291 when tall,
    ''' 400 when wide.
    ''' </summary>
    Public preViewPageSizePortrait As Double = 291
    Public preViewPageSizeLandscape As Double = 400

    Public defaultBorderType As Integer = 0
    Public defaultBorderSize As Double = 0.0#
    ''' <summary>
    ''' loadSavedFileInfo writes this value and defaultMarginSize into the text boxes when the
    ''' marker layer holds no grommetSize.
    ''' </summary>
    Public defaultGrommetSize As Double = 0.25
    Public defaultMarginSize As Double = 0.0#
    Public defaultGrommetSpacingVertical As Double = 0.0#
    Public defaultGrommetSpacingHorizontal As Double = 0.0#
    Public defaultNumOfGrommetsVertical As Integer = 0
    Public defaultNumOfGrommetsHorizontal As Integer = 0

    Private pathToLanguageFolder As String = ""

    Public spacingVerticalValid As Boolean = True
    Public spacingHorizontalValid As Boolean = True
    Public marginFromPageValid As Boolean = True
    Public maxMarginValue As Double = 0.01

    ''' <summary>
    ''' Edges of the selection taken when the dialog opened. Right is PositionX plus width, and
    ''' bottom is PositionY minus height, so Y grows upward; PositionY 10 with height 4 gives bottom
    ''' 6.
    ''' </summary>
    Public currentActiveSelectionLeft As Double = 0.0#
    Public currentActiveSelectionTop As Double = 0.0#
    Public currentActiveSelectionRight As Double = 0.0#
    Public currentActiveSelectionBottom As Double = 0.0#
    ''' <summary>
    ''' The radio handlers set SelectionIsValid: True when the selection is the source, False when
    ''' the page is.
    ''' </summary>
    Public SelectionIsValid As Boolean = False
    Public processSelectionPreview As Boolean = False
    Public processSelectionPreviewDone As Boolean = False
    Public selectionIsReady As Boolean = False
    ''' <summary>
    ''' Set in the constructor before the background worker starts: the selection flag only when a
    ''' selection has width, the page flag always.
    ''' </summary>
    Public runSelectionPreview As Boolean = False
    Public runPagePreview As Boolean = False

    ''' <summary>
    ''' The constructor reads these lists by fixed index right after initUILang, so they must then
    ''' reach at least: title 4, label 13, Tooltip 20, button 7, Internals 4. Title(3) names the
    ''' marker layer and title(0) the palette colour.
    ''' </summary>
    Public Border_and_Grommet_title As New List(Of String)
    Public Border_and_Grommet_label As New List(Of String)
    Public Border_and_Grommet_Tooltip As New List(Of String)
    Public Border_and_Grommet_button As New List(Of String)
    Public Border_and_Grommet_Internals As New List(Of String)
    Public Border_and_Grommet_units As New List(Of String)
    ''' <summary>
    ''' The constructor wires the DoWork, ProgressChanged and RunWorkerCompleted handlers; progress
    ''' reporting and cancellation are both enabled.
    ''' </summary>
    Private bw As New BackgroundWorker()

    ''' <summary>
    ''' Builds the dialog for the drawing application object passed in. String lists must be ready
    ''' before any label is set, and page sizes must be known before calculateRatio and the first
    ''' preview run.
    ''' </summary>
    Public Sub New(draw As Object)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.GridDialog.Cursor = System.Windows.Input.Cursors.Wait
        ' Shares the shared s_DSInstance data source and gives it a back reference to this
        ' control.
        Me.DataSource = s_DSInstance
        Me.DataSource.CustomControl = Me
        bw.WorkerReportsProgress = True
        bw.WorkerSupportsCancellation = True

        AddHandler bw.DoWork, New DoWorkEventHandler(AddressOf bw_DoWork)
        AddHandler bw.ProgressChanged, New ProgressChangedEventHandler(AddressOf bw_ProgressChanged)
        AddHandler bw.RunWorkerCompleted, New RunWorkerCompletedEventHandler(AddressOf bw_RunWorkerCompleted)
        'initialize draw applcaiton object
        Me.CyrofenDraw = draw
        originalBackgroundButtonColor = New System.Windows.Media.SolidColorBrush(CType(System.Windows.Media.ColorConverter.ConvertFromString("#FFDDDDDD"), System.Windows.Media.Color))
        ' With Optimization off, CyrofenDRAW keeps its normal screen updating while the dialog
        ' works.
        Me.CyrofenDraw.Optimization = False

        ' Must run before the control captions below, which index the string lists.
        initUILang()
        setDocUnits()

        Me.borderTypeComboBox.Items.Add(Border_and_Grommet_button(4))
        Me.borderTypeComboBox.Items.Add(Border_and_Grommet_button(5))
        Me.borderTypeComboBox.Items.Add(Border_and_Grommet_button(6))
        Me.borderTypeComboBox.Items.Add(Border_and_Grommet_button(7))
        ' With index 0 forced here, only the first branch of the tooltip chain below can run
        ' during construction.
        Me.borderTypeComboBox.SelectedIndex = 0
        Me.borderLabel.Content = Border_and_Grommet_title(0)
        Me.grommetLabel.Content = Border_and_Grommet_title(1)
        Me.placmentLabel.Content = Border_and_Grommet_title(2)
        Me.sourceAreaLabel.Content = Border_and_Grommet_title(4)

        Me.sourceAreaSelectionRadio.Content = Border_and_Grommet_label(13)
        Me.sourceAreaPageRadio.Content = Border_and_Grommet_label(12)
        Me.EnableBorder.Content = Border_and_Grommet_label(0)
        Me.typeLabel.Content = Border_and_Grommet_label(1)
        Me.sizeLabel.Content = Border_and_Grommet_label(2)
        Me.EnableGrommets.Content = Border_and_Grommet_label(3)
        Me.grommetsInBorder.Content = Border_and_Grommet_label(4)
        Me.grommetsSizeLabel.Content = Border_and_Grommet_label(2)
        Me.grommetsMarginLabel.Content = Border_and_Grommet_label(5)
        Me.grommetsPerSideRadio.Content = Border_and_Grommet_label(9)
        Me.grommetsSpacingRadio.Content = Border_and_Grommet_label(8)
        Me.grommetSpacingVerticalLabel.Content = Border_and_Grommet_label(11)
        Me.grommetSpacingHorizontalLabel.Content = Border_and_Grommet_label(10)
        Me.numOfGrommetsVerticalLabel.Content = Border_and_Grommet_label(11)
        Me.numOfGrommetsHorizontalLabel.Content = Border_and_Grommet_label(10)

        Me.EnableBorder.ToolTip = Border_and_Grommet_Tooltip(0)
        Me.typeLabel.ToolTip = Border_and_Grommet_Tooltip(1)
        Me.sizeLabel.ToolTip = Border_and_Grommet_Tooltip(2)
        Me.borderSize.ToolTip = Border_and_Grommet_Tooltip(2)
        Me.EnableGrommets.ToolTip = Border_and_Grommet_Tooltip(3)
        Me.grommetsInBorder.ToolTip = Border_and_Grommet_Tooltip(4)
        Me.grommetsSizeLabel.ToolTip = Border_and_Grommet_Tooltip(5)
        Me.grommetSize.ToolTip = Border_and_Grommet_Tooltip(5)
        Me.grommetsMarginLabel.ToolTip = Border_and_Grommet_Tooltip(6)
        Me.marginFromPage.ToolTip = Border_and_Grommet_Tooltip(6)
        Me.grommetsPerSideRadio.ToolTip = Border_and_Grommet_Tooltip(7)
        Me.grommetsSpacingRadio.ToolTip = Border_and_Grommet_Tooltip(18)
        Me.sourceAreaSelectionRadio.ToolTip = Border_and_Grommet_Tooltip(19)
        Me.sourceAreaPageRadio.ToolTip = Border_and_Grommet_Tooltip(20)

        If Me.borderTypeComboBox.SelectedIndex = 0 Then
            Me.borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(9)
        ElseIf Me.borderTypeComboBox.SelectedIndex = 1 Then
            Me.borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(10)
        ElseIf Me.borderTypeComboBox.SelectedIndex = 2 Then
            Me.borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(11)
        ElseIf Me.borderTypeComboBox.SelectedIndex = 3 Then
            Me.borderTypeComboBox.ToolTip = Border_and_Grommet_Tooltip(12)
        End If
        ' Each placement button tooltip joins an Internals entry and a Tooltip entry on separate
        ' lines.
        Me.grommetsInCorners.ToolTip = Border_and_Grommet_Internals(0) + Environment.NewLine + Border_and_Grommet_Tooltip(13)
        Me.grommetsInTop.ToolTip = Border_and_Grommet_Internals(1) + Environment.NewLine + Border_and_Grommet_Tooltip(14)
        Me.grommetsInBottom.ToolTip = Border_and_Grommet_Internals(2) + Environment.NewLine + Border_and_Grommet_Tooltip(15)
        Me.grommetsInLeft.ToolTip = Border_and_Grommet_Internals(3) + Environment.NewLine + Border_and_Grommet_Tooltip(16)
        Me.grommetsInRight.ToolTip = Border_and_Grommet_Internals(4) + Environment.NewLine + Border_and_Grommet_Tooltip(17)

        Dim alreadyProcessed As Boolean = False
        ' Layer indexes run from 1 to Count; the scan starts at the highest index and stops at the
        ' first layer whose name matches the marker title.
        For i As Integer = Me.CyrofenDraw.ActivePage.Layers.Count To 1 Step -1
            If Me.CyrofenDraw.ActivePage.Layers.Item(i).Name = Border_and_Grommet_title(3) Then

                ' In an If test, a stored value that converts to False, such as 0, is treated the
                ' same as a page that was never processed.
                If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("pageProcessed", 1) Then
                    loadSavedFileInfo()
                Else
                    ' An unprocessed marker layer gets the same start-up as a page without one:
                    ' the full page with zero offsets and only the corner grommets pressed.
                    Me.pageSizeHeightNative = Me.CyrofenDraw.ActivePage.SizeHeight
                    Me.pageSizeWidthNative = Me.CyrofenDraw.ActivePage.SizeWidth
                    Me.actualPageSizeWidth = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeWidth, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.HUnits)
                    Me.startPreviewWidth = 0.0#
                    Me.actualPageSizeHeight = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeHeight, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.VUnits)
                    Me.startPreviewHeight = 0.0#

                    Me.grommetsInCornersPressed = True
                    Me.grommetsInCorners.Background = System.Windows.Media.Brushes.White
                    Me.updateGrommets("grommetsInCorners")
                End If
                alreadyProcessed = True
                Exit For
            End If
        Next
        ' No marker layer was found, so the whole active page is measured and corner grommets are
        ' pressed by default.
        If Not (alreadyProcessed) Then
            Me.pageSizeHeightNative = Me.CyrofenDraw.ActivePage.SizeHeight
            Me.pageSizeWidthNative = Me.CyrofenDraw.ActivePage.SizeWidth
            Me.actualPageSizeWidth = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeWidth, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.HUnits)
            Me.startPreviewWidth = 0.0#
            Me.actualPageSizeHeight = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeHeight, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.VUnits)
            Me.startPreviewHeight = 0.0#

            Me.grommetsInCornersPressed = True
            Me.grommetsInCorners.Background = System.Windows.Media.Brushes.White
            Me.updateGrommets("grommetsInCorners")

        End If

        ' A selection with zero width counts as no selection; in that case the selection fields
        ' keep their defaults and currentActiveSelection is not assigned here.
        If Me.CyrofenDraw.ActiveSelectionRange.SizeWidth > 0.0# Then
            Me.currentActiveSelection = Me.CyrofenDraw.ActiveSelectionRange
            Me.currentActiveSelectionLeft = Me.currentActiveSelection.PositionX
            Me.currentActiveSelectionTop = Me.currentActiveSelection.PositionY
            Me.currentActiveSelectionRight = Me.currentActiveSelection.PositionX + Me.currentActiveSelection.SizeWidth
            Me.currentActiveSelectionBottom = Me.currentActiveSelection.PositionY - Me.currentActiveSelection.SizeHeight

        End If


        ' Start initial preview
        If Me.actualPageSizeHeight >= Me.actualPageSizeWidth Then
            Me.calculateRatio(Me.preViewPageSizePortrait, Me.pageSizeHeightNative)
        Else
            Me.calculateRatio(Me.preViewPageSizeLandscape, Me.pageSizeWidthNative)

        End If

        If Me.CyrofenDraw.ActiveSelectionRange.SizeWidth > 0.0# Then
            Me.runSelectionPreview = True

        End If
        Me.runPagePreview = True
        ' The worker starts only when idle, and the load indicators are shown only when it starts.
        If bw.IsBusy <> True Then
            bw.RunWorkerAsync()
            Me.loadProgressIndicators.Visibility = System.Windows.Visibility.Visible
        End If

        Me.showPreviewPageSize()

    End Sub

    ''' <summary>
    ''' Rounds both displayed sizes to three decimals, with midpoints away from zero, so 8.26771653
    ''' shows as 8.268. The text is label(7), the height and the unit, then label(6), the width and
    ''' the unit. Always returns True.
    ''' </summary>
    Public Function showPreviewPageSize() As Boolean

        Me.previewDisplayPageHeight = Math.Round(Me.actualPageSizeHeight, 3, MidpointRounding.AwayFromZero)
        Me.previewDisplayPageWidth = Math.Round(Me.actualPageSizeWidth, 3, MidpointRounding.AwayFromZero)
        Me.previewDisplay.Content = Me.Border_and_Grommet_label(7) & " " & Me.previewDisplayPageHeight & " " & Me.currentMeasurementUnit & ", " & Me.Border_and_Grommet_label(6) & " " & Me.previewDisplayPageWidth & " " & Me.currentMeasurementUnit

        Return True
    End Function

    ''' <summary>
    ''' Restores dialog state from properties stored on the marker layer. Each value is used only
    ''' when its stored value tests True in an If, so a stored 0 or False falls back to the page or
    ''' to defaults. Placement buttons not stored stay unpressed; corners are not pressed by default
    ''' on this path.
    ''' </summary>
    Public Function loadSavedFileInfo() As Boolean
        Dim currentSavedUnits As Cyrofen.Interop.VGCore.cdrUnit
        Dim currentSavedPageSizeWidth As Double = 0.0#
        Dim currentSavedPageSizeHeight As Double = 0.0#
        Dim currentSavedBorderSize As Double = 0.0#
        Dim currentSavedNativeBorderSize As Double = 0.0#

        ' Saved border size is read in these units; if none are stored, the vertical ruler unit
        ' stands in.
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("dialogUnits", 1) Then
            currentSavedUnits = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("dialogUnits", 1)
        Else
            currentSavedUnits = Me.CyrofenDraw.ActiveDocument.Rulers.VUnits
        End If

        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("actualPageSizeWidth", 1) Then
            currentSavedPageSizeWidth = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("actualPageSizeWidth", 1)
        Else
            currentSavedPageSizeWidth = Me.CyrofenDraw.ActivePage.SizeWidth
        End If
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("actualPageSizeHeight", 1) Then
            currentSavedPageSizeHeight = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("actualPageSizeHeight", 1)
        Else
            currentSavedPageSizeHeight = Me.CyrofenDraw.ActivePage.SizeHeight
        End If

        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("borderSize", 1) Then
            currentSavedBorderSize = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("borderSize", 1)
            Me.borderSize.Text = currentSavedBorderSize.ToString()
            currentSavedNativeBorderSize = Me.CyrofenDraw.ConvertUnits(currentSavedBorderSize, currentSavedUnits, Cyrofen.Interop.VGCore.cdrUnit.cdrInch)
        Else
            ' With no stored border size, 1 in the saved units is used and converted to inches the
            ' same way.
            currentSavedBorderSize = 1.0#
            Me.borderSize.Text = currentSavedBorderSize.ToString()
            currentSavedNativeBorderSize = Me.CyrofenDraw.ConvertUnits(currentSavedBorderSize, currentSavedUnits, Cyrofen.Interop.VGCore.cdrUnit.cdrInch)

        End If

        ' The saved original size is used only if the page still has the size stored as
        ' stretchedPageSize; any other page size resets to the full current page with zero
        ' offsets.
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("actualPageSizeWidth", 1) And Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("actualPageSizeHeight", 1) Then
            If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("stretchedPageSizeHeight", 1) = Me.CyrofenDraw.ActivePage.SizeHeight And Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("stretchedPageSizeWidth", 1) = Me.CyrofenDraw.ActivePage.SizeWidth Then
                Me.actualPageSizeWidth = Me.CyrofenDraw.ConvertUnits(currentSavedPageSizeWidth, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.HUnits)
                ' Centres the original area in the larger page: page width 26 with saved width 24
                ' gives an offset of 1 on each side.
                Me.startPreviewWidth = (Me.CyrofenDraw.ActivePage.SizeWidth - currentSavedPageSizeWidth) / 2.0#
                Me.pageSizeWidthNative = currentSavedPageSizeWidth
                Me.actualPageSizeHeight = Me.CyrofenDraw.ConvertUnits(currentSavedPageSizeHeight, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.VUnits)
                Me.startPreviewHeight = (Me.CyrofenDraw.ActivePage.SizeHeight - currentSavedPageSizeHeight) / 2.0#
                Me.pageSizeHeightNative = currentSavedPageSizeHeight
            Else
                Me.actualPageSizeWidth = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeWidth, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.HUnits)
                Me.startPreviewWidth = 0.0#
                Me.pageSizeWidthNative = Me.CyrofenDraw.ActivePage.SizeWidth
                Me.actualPageSizeHeight = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeHeight, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.VUnits)
                Me.startPreviewHeight = 0.0#
                Me.pageSizeHeightNative = Me.CyrofenDraw.ActivePage.SizeHeight
            End If
        Else
            Me.actualPageSizeWidth = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeWidth, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.HUnits)
            Me.startPreviewWidth = 0.0#
            Me.pageSizeWidthNative = Me.CyrofenDraw.ActivePage.SizeWidth
            Me.actualPageSizeHeight = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeHeight, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.VUnits)
            Me.startPreviewHeight = 0.0#
            Me.pageSizeHeightNative = Me.CyrofenDraw.ActivePage.SizeHeight
        End If

        'border settings:
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("borderTypeComboBoxSelectedIndex", 1) Then

            ' A stored index of 0 tests False, so this branch is skipped and the combo keeps the
            ' index 0 set in the constructor.
            Me.borderTypeComboBox.SelectedIndex = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("borderTypeComboBoxSelectedIndex", 1)
            Me.borderColorHex = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("borderColorHex", 1)
            ' FindColor returns 0 when the palette has no colour with that name; otherwise the
            ' found colour goes into the shared myNewColor field, which lives across dialog
            ' instances.
            If Me.CyrofenDraw.ActiveDocument.Palette.FindColor(Border_and_Grommet_title(0)) <> 0 Then
                BorderAndGrommet.DrawDialog.myNewColor = Me.CyrofenDraw.ActiveDocument.Palette.Item(Me.CyrofenDraw.ActiveDocument.Palette.FindColor(Border_and_Grommet_title(0)))
                BorderAndGrommet.DrawDialog.myNewColor.SetName(Border_and_Grommet_title(0))
            End If
        End If

        'grommet settings:
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetSize", 1) Then
            Me.grommetSize.Text = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetSize", 1)
            Me.marginFromPage.Text = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("marginFromPage", 1)
        Else
            Me.grommetSize.Text = Me.defaultGrommetSize.ToString()
            Me.marginFromPage.Text = Me.defaultMarginSize.ToString()
        End If
        ' Both distribution checks run independently, so a layer storing both flags true sets both
        ' radios, the spacing one last.
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("distributionPerSide", 1) Then
            grommetsPerSideRadio.IsChecked = True
            Me.numOfGrommetsVertical.Text = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("numOfGrommetsVertical", 1)
            Me.numOfGrommetsHorizontal.Text = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("numOfGrommetsHorizontal", 1)
        End If
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("distributionSpacing", 1) Then
            Me.grommetsSpacingRadio.IsChecked = True
            Me.grommetSpacingVertical.Text = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetSpacingVertical", 1)
            Me.grommetSpacingHorizontal.Text = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetSpacingHorizontal", 1)
        End If

        ' The flag is assigned only inside a True test, so it ends up True; updateGrommets gets
        ' the button name for each pressed side.
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInCornersPressed", 1) Then
            Me.grommetsInCornersPressed = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInCornersPressed", 1)
            Me.grommetsInCorners.Background = System.Windows.Media.Brushes.White
            Me.updateGrommets("grommetsInCorners")
        End If
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInTopPressed", 1) Then
            Me.grommetsInTopPressed = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInTopPressed", 1)
            Me.grommetsInTop.Background = System.Windows.Media.Brushes.White
            Me.updateGrommets("grommetsInTop")
        End If
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInBottomPressed", 1) Then
            Me.grommetsInBottomPressed = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInBottomPressed", 1)
            Me.grommetsInBottom.Background = System.Windows.Media.Brushes.White
            Me.updateGrommets("grommetsInBottom")
        End If
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInLeftPressed", 1) Then
            Me.grommetsInLeftPressed = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInLeftPressed", 1)
            Me.grommetsInLeft.Background = System.Windows.Media.Brushes.White
            Me.updateGrommets("grommetsInLeft")
        End If
        If Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInRightPressed", 1) Then
            Me.grommetsInRightPressed = Me.CyrofenDraw.ActivePage.Layers(Border_and_Grommet_title(3)).Properties("grommetsInRightPressed", 1)
            Me.grommetsInRight.Background = System.Windows.Media.Brushes.White
            Me.updateGrommets("grommetsInRight")
        End If


        Return True
    End Function
    ''' <summary>
    ''' The ratio here comes straight from the current page size, not from pageSizeWidthNative or
    ''' pageSizeHeightNative, which this handler leaves unchanged. Saved stretch offsets are
    ''' dropped, since both starts are reset to 0.
    ''' </summary>
    Private Sub sourceAreaPageRadio_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles sourceAreaPageRadio.Click
        Me.SelectionIsValid = False
        Me.sourceAreaSelectionRadio.IsEnabled = False

        Me.actualPageSizeWidth = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeWidth, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.HUnits)
        Me.startPreviewWidth = 0.0#
        Me.actualPageSizeHeight = Me.CyrofenDraw.ConvertUnits(Me.CyrofenDraw.ActivePage.SizeHeight, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.VUnits)
        Me.startPreviewHeight = 0.0#
        If Me.actualPageSizeHeight >= Me.actualPageSizeWidth Then
            Me.calculateRatio(Me.preViewPageSizePortrait, Me.CyrofenDraw.ActivePage.SizeHeight)
        Else
            Me.calculateRatio(Me.preViewPageSizeLandscape, Me.CyrofenDraw.ActivePage.SizeWidth)

        End If

        showPreviewPageSize()
        ' True tells showpreview the page is the source; the selection handler passes False.
        showpreview(True)
    End Sub

    ''' <summary>
    ''' Depends on currentActiveSelection having been captured by the constructor, which happens
    ''' only when a selection with width existed when the dialog opened.
    ''' </summary>
    Private Sub sourceAreaSelectionRadio_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles sourceAreaSelectionRadio.Click
        Me.SelectionIsValid = True
        Me.sourceAreaPageRadio.IsEnabled = False

        Me.actualPageSizeWidth = Me.CyrofenDraw.ConvertUnits(Me.currentActiveSelection.SizeWidth, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.HUnits)
        Me.startPreviewWidth = 0.0#
        Me.actualPageSizeHeight = Me.CyrofenDraw.ConvertUnits(Me.currentActiveSelection.SizeHeight, Cyrofen.Interop.VGCore.cdrUnit.cdrInch, Me.CyrofenDraw.ActiveDocument.Rulers.VUnits)
        Me.startPreviewHeight = 0.0#
        If Me.actualPageSizeHeight >= Me.actualPageSizeWidth Then
            Me.calculateRatio(Me.preViewPageSizePortrait, Me.currentActiveSelection.SizeHeight)
        Else
            Me.calculateRatio(Me.preViewPageSizeLandscape, Me.currentActiveSelection.SizeWidth)

        End If

        showPreviewPageSize()
        showpreview(False)
    End Sub

    ''' <summary>
    ''' Adds Increment to the bar; WPF range controls clamp Value to Minimum..Maximum, so overshoot
    ''' stops at the maximum. Completion forces the bar full and hides the indicators. It touches UI
    ''' elements, so it must run on the UI thread. Always returns True.
    ''' </summary>
    Public Function showProgressInUI(ByVal Increment As Integer, ByVal Compleeted As Boolean) As Boolean
        loadProgressBar.Value = loadProgressBar.Value + Increment
        If Compleeted Then
            loadProgressBar.Value = loadProgressBar.Maximum
            Me.loadProgressIndicators.Visibility = System.Windows.Visibility.Hidden
        End If
        Return True
    End Function

End Class
End Namespace
