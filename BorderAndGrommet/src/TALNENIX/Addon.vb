Namespace TALNENIX
''' <summary>
''' The add-in's entry: the host creates it with its application, and it registers the data
''' source that the Border and Grommet dialog runs on.
''' </summary>
<System.AddIn.AddIn("BorderAndGrommet")>
Public Class Addon
    Public Sub New(ByVal app As Cyrofen.Interop.VGCore.ICUIApplication)
        app.RegisterDataSource("BorderAndGrommetDatasource", New AddonDatasourceFactory, Nothing, False)
    End Sub
End Class

Public Class AddonDatasourceFactory
    Implements Cyrofen.Interop.VGCore.ICUIDataSourceFactory
    Public Function CreateDataSource(ByVal dataSourceName As String, ByVal proxy As Cyrofen.Interop.VGCore.DataSourceProxy) As Object Implements Cyrofen.Interop.VGCore.ICUIDataSourceFactory.CreateDataSource
        Return New AddonDataSource(proxy)
    End Function
End Class
End Namespace
