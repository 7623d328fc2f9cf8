' Registers a named data source with the host application when the add-in is built. The host later
' creates one data source object per request through the factory. Each object wraps the proxy and
' exposes DialogContent, which joins the running assembly's file path with a type name.
Imports System.ComponentModel
Imports Cyrofen.Interop.PhotoPaintCore
Imports System.Runtime.InteropServices

<System.AddIn.AddIn("PrepAndStretch")>
Public Class Addon
    Public Sub New(ByVal app As ICUIApplication)
        app.RegisterDataSource("PrepAndStretchDatasource", New AddonDatasourceFactory, Nothing, False)
    End Sub
End Class

Public Class AddonDatasourceFactory
    Implements ICUIDataSourceFactory
    Public Function CreateDataSource(ByVal dataSourceName As String, ByVal proxy As DataSourceProxy) As Object Implements ICUIDataSourceFactory.CreateDataSource
        ' The requested name is ignored, so every call returns a new data source bound to the
        ' given proxy.
        Return New AddonDataSource(proxy)
    End Function
End Class

''' <summary>
''' AutoDual exposes this class's public members to COM callers.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class AddonDataSource
    Implements INotifyPropertyChanged  

    Private m_AppProxy As DataSourceProxy
    Private m_App As Application

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Sub New(ByVal proxy As DataSourceProxy)
        m_AppProxy = proxy
        ' The cast throws if the proxy's application isn't an Application.
        m_App = CType(proxy.Application, Application)
    End Sub
 
    Public Sub NotifyPropertyChanged(ByVal strProperty As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strProperty))
    End Sub

    Public ReadOnly Property DialogContent As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.Location & ", PrepAndStretch.DockerPP"
        End Get
    End Property

End Class
