''' <summary>
''' Checks that the PrepAndStretch entry point registers its factory once, with no listener and a
''' False flag. It also checks that a data source made by that factory reports its panel location
''' and raises PropertyChanged with the name it is given.
''' </summary>
<TestFixture>
Public Class AddonTests

    <Test>
    Public Sub AddonRegistersItsDataSourceFactory()
        Dim app As New Host.StandInApplication()

        Dim entry As New Addon(app)

        Assert.That(app.DataSources.Count, [Is].EqualTo(1))
        Assert.That(app.DataSources(0).Item1, [Is].EqualTo("PrepAndStretchDatasource"))
        Assert.That(app.DataSources(0).Item2, [Is].InstanceOf(Of AddonDatasourceFactory))
        Assert.That(app.DataSources(0).Item3, [Is].Null)
        Assert.That(app.DataSources(0).Item4, [Is].False)
    End Sub

    <Test>
    Public Sub FactoryMakesADataSourceThatNamesItsPanelAndPassesPropertyNames()
        Dim app As New Host.StandInApplication()
        ' CreateDataSource ignores the name it is passed and always builds a new AddonDataSource
        ' over the proxy.
        Dim dataSource = CType(New AddonDatasourceFactory().CreateDataSource("PrepAndStretchDatasource", New Host.StandInProxy(app)), AddonDataSource)
        Dim names As New List(Of String)
        AddHandler dataSource.PropertyChanged, Sub(sender, e) names.Add(e.PropertyName)

        dataSource.NotifyPropertyChanged("DialogContent")

        Assert.That(dataSource.DialogContent, [Is].EqualTo(GetType(Addon).Assembly.Location & ", PrepAndStretch.DockerPP"))
        Assert.That(GetType(Addon).Assembly.Location, [Does].EndWith("TALNENIX.dll"))
        Assert.That(names, [Is].EqualTo({"DialogContent"}))
    End Sub

End Class
