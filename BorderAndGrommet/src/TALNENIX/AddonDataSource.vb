' Exposes border settings and dialog actions to the host application through a COM-visible data
' source that a dialog can bind to. The constructor keeps the proxy and its application, then
' stores itself in a shared field on DrawDialog. Property setters save the value and then announce
' the change through NotifyPropertyChanged, which tells the proxy's listeners and any
' INotifyPropertyChanged subscribers. CustomControl must be set before OnOKPress, OnOkDialog or
' OnReset run, because each of them calls into it directly.
Imports System.IO
Imports System.ComponentModel
Imports System.Reflection
Imports CUI = Cyrofen.Interop.VGCore
Imports BorderAndGrommet

Namespace TALNENIX
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class AddonDataSource
    Implements INotifyPropertyChanged


    Private m_AppProxy As CUI.DataSourceProxy
    Private m_App As CUI.Application
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Public Sub New(ByVal proxy As CUI.DataSourceProxy)
        m_AppProxy = proxy
        m_App = proxy.Application
        ' Each new instance overwrites this shared reference, so DrawDialog only reaches the most
        ' recently constructed data source.
        DrawDialog.s_DSInstance = Me
    End Sub

    Public Sub NotifyPropertyChanged(ByVal strProperty As String)
        ' Proxy listeners are notified first, and .NET binding subscribers second.
        m_AppProxy.UpdateListeners(strProperty)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strProperty))
    End Sub

    Public Property CustomControl As DrawDialog
    Public Sub OnShowDialog()
        m_App.FrameWork.ShowDialog("2a2fe5ee-dbb9-4c3d-9eb5-d42c19e4b9af")
    End Sub

    Public Property OKButtonEnabled As Boolean = False

    ''' <summary>
    ''' The OK button is disabled before the control's OK logic runs, and the dialog is hidden last,
    ''' using the same identifier that OnShowDialog uses.
    ''' </summary>
    Public Sub OnOKPress()
        enableDisableOKBt(False)
        CustomControl.okFromOutside()
        m_App.FrameWork.HideDialog("2a2fe5ee-dbb9-4c3d-9eb5-d42c19e4b9af")
    End Sub
    Public Sub enableDisableOKBt(enableit As Boolean)
        If enableit = True Then
            OKButtonEnabled = True
        Else
            OKButtonEnabled = False
        End If
        ' Only the proxy is notified here; PropertyChanged is not raised for OKButtonEnabled.
        m_AppProxy.UpdateListeners("OKButtonEnabled")
    End Sub
    Public ReadOnly Property DialogContent As String
        Get
            ' Joins the running assembly's file path and a type name, separated by a comma and a
            ' space.
            Return [Assembly].GetExecutingAssembly.Location + ", BorderAndGrommet.DrawDialog"
        End Get
    End Property

    Public Sub OnOkDialog()
        CustomControl.okFromOutside()
    End Sub

    Public Sub OnCancelDialog()
        ' Removes the temporary PNGs from the temp folder if they exist, then switches off the
        ' application's Optimization flag.
        If File.Exists(Path.GetTempPath & "image.png") Then
            File.Delete(Path.GetTempPath & "image.png")
        End If
        If File.Exists(Path.GetTempPath & "imageSelection.png") Then
            File.Delete(Path.GetTempPath & "imageSelection.png")
        End If
        m_App.Optimization = False
    End Sub

    Public Sub OnReset()
        CustomControl.resetToPresets()
    End Sub

    Public Sub OnHelp()

    End Sub

    ''' <summary>
    ''' The setters do not enforce the 1 to 1000000 bounds; they only store and announce the values.
    ''' </summary>
    Private m_borderSize As Double = 100
    Private m_MinborderSize As Double = 1
    Private m_MaxborderSize As Double = 1000000
    Private m_Enableborder As Boolean

    Public Property borderSize As Double
        Get
            Return m_borderSize
        End Get
        Set(ByVal value As Double)
            m_borderSize = value
            NotifyPropertyChanged("borderSize")
            ' The outline size is always a thousandth of the border size, so 100 gives 0.1. Until
            ' this setter first runs, the outline keeps its initial value of 2.
            borderOutlineSize = m_borderSize / 1000
        End Set
    End Property
    Public Property MinborderSize As Double
        Get
            Return m_MinborderSize
        End Get
        Set(ByVal value As Double)
            m_MinborderSize = value
            NotifyPropertyChanged("MinborderSize")
        End Set
    End Property
    Public Property MaxborderSize As Double
        Get
            Return m_MaxborderSize
        End Get
        Set(ByVal value As Double)
            m_MaxborderSize = value
            NotifyPropertyChanged("MaxborderSize")
        End Set
    End Property
    Public Property Enableborder As Boolean
        Get
            Return m_Enableborder
        End Get
        Set(ByVal value As Boolean)
            m_Enableborder = value
            NotifyPropertyChanged("Enableborder")

        End Set
    End Property
    Private m_borderOutlineSize As Double = 2
    Public Property borderOutlineSize As Double
        Get
            Return m_borderOutlineSize
        End Get
        Set(ByVal value As Double)
            m_borderOutlineSize = value
            NotifyPropertyChanged("borderOutlineSize")
        End Set
    End Property

End Class
End Namespace
