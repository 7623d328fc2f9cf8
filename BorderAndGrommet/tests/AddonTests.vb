''' <summary>
''' Checks two things the dialog depends on at start-up. Constructing Addon must register one data
''' source under the dialog's name, with an AddonDatasourceFactory, no listener and a False flag, as
''' recorded by a fake application. StringData.xml, beside the add-in's assembly, must hold at least
''' a set number of string elements in each category, each element empty and carrying a value
''' attribute.
''' </summary>
<TestFixture>
Public Class AddonTests

    ''' <summary>Keeps what RegisterDataSource is given, as the host's application does.</summary>
    Private Class RegisteringApplication
        Implements Cyrofen.Interop.VGCore.ICUIApplication
        ''' <summary>
        ''' One array per call, in the order name, factory, listener, flag; the assertions below
        ''' read these positions.
        ''' </summary>
        Public ReadOnly Registered As New List(Of Object())

        Public Sub RegisterDataSource(DataSourceName As String, Factory As Cyrofen.Interop.VGCore.ICUIDataSourceFactory, Listener As Object, Flag As Boolean) Implements Cyrofen.Interop.VGCore.ICUIApplication.RegisterDataSource
            Registered.Add({DataSourceName, Factory, Listener, Flag})
        End Sub
    End Class

    <Test>
    Public Sub AddonRegistersTheDialogsDataSourceFactory()
        Dim app As New RegisteringApplication()

        Dim entry As New TALNENIX.Addon(app)

        Assert.That(app.Registered.Count, [Is].EqualTo(1))
        Assert.That(app.Registered(0)(0), [Is].EqualTo("BorderAndGrommetDatasource"))
        Assert.That(app.Registered(0)(1), [Is].InstanceOf(Of TALNENIX.AddonDatasourceFactory))
        Assert.That(app.Registered(0)(2), [Is].Null)
        Assert.That(app.Registered(0)(3), [Is].False)
    End Sub

    <Test>
    Public Sub LanguageFileBesideTheAddInHoldsEveryStringTheDialogIndexes()
        Dim languageFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(TALNENIX.Addon).Assembly.Location), "StringData.xml")
        ' Maps each category's key attribute to its string elements; a repeated key makes
        ' ToDictionary throw, and a missing category fails at the lookup below.
        Dim strings = System.Xml.Linq.XDocument.Load(languageFile).Root.Elements("category").ToDictionary(Function(category) category.Attribute("key").Value, Function(category) category.Elements("string").ToList())

        For Each expected In New Dictionary(Of String, Integer) From {{"Border_and_Grommet_title", 5}, {"Border_and_Grommet_label", 14}, {"Border_and_Grommet_Tooltip", 21}, {"Border_and_Grommet_button", 8}, {"Border_and_Grommet_Internals", 5}, {"Border_and_Grommet_units", 4}}
            Assert.That(strings(expected.Key).Count, [Is].GreaterThanOrEqualTo(expected.Value), expected.Key)
            ' initUILang takes a value only from a string element with no content of its own.
            Assert.That(strings(expected.Key).All(Function(element) element.IsEmpty AndAlso element.Attribute("value") IsNot Nothing), expected.Key)
        Next
    End Sub

End Class
