' Part of a WPF user control that holds a WithEvents link to the Cyrofen drawing application and
' keeps page, preview-size, grommet-count and selection state in fields. initUILang picks one
' StringData.xml, walks each category element, and copies the value attribute of every string
' element into the list named by that category's key. A DataSource dependency property exposes a
' TALNENIX.AddonDataSource instance to bindings.
Imports System.Windows
Imports System.Xml
Imports System.IO
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Imports System.Windows.Threading
Imports Cyrofen.Interop.VGCore

Namespace BorderAndGrommet
Partial Public Class DrawDialog
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Declared WithEvents so methods of this class can handle the application's events with
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents CyrofenDraw As Cyrofen.Interop.VGCore.Application


    ''' <summary>
    ''' Shared, so every DrawDialog instance sees one color value; it stays Nothing until assigned.
    ''' </summary>
    Private Shared myNewColor As Cyrofen.Interop.VGCore.Color = Nothing

    Public currentPageIndex As Integer
    Public currentPageName As String


    Public previewDisplayPageHeight As Double
    Public previewDisplayPageWidth As Double

    
    Public numGrommetsVertical As Integer
    Public numGrommetsHorizontal As Integer

    Private currentActiveSelection As Cyrofen.Interop.CyrofenDRAW.ShapeRange


    Public Shared s_DSInstance As TALNENIX.AddonDataSource = Nothing
    ''' <summary>
    ''' Registered once for the type with the name DataSource, owner DrawDialog and default Nothing;
    ''' the DataSource property reads and writes through it, so bindings and styles can also set the
    ''' value.
    ''' </summary>
    Private Shared ReadOnly DataSourceProperty As DependencyProperty = DependencyProperty.Register("DataSource", (GetType(TALNENIX.AddonDataSource)), GetType(DrawDialog), New PropertyMetadata(Nothing))



    ''' <summary>
    ''' Fills the six string lists from the first language file found. The search order is
    ''' StringData.xml in a subfolder of this assembly's folder named by the host's language code,
    ''' then StringData.xml beside the assembly, then the file under the host's language folder.
    ''' CyrofenDraw must be set and all six lists must exist before this is called, or a
    ''' NullReferenceException is thrown. The return value is always 0, and errors surface only as
    ''' exceptions.
    ''' </summary>
    Public Function initUILang() As Integer

         Dim strPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        Dim languagePath As String = CyrofenDraw.Application.LanguagePath
        ' Takes the last two characters of LanguagePath, so a path ending in \EN gives EN; a path
        ' shorter than two characters makes Substring throw.
        Dim languageCode As String = languagePath.Substring((languagePath.Length - 2), 2)
        Dim customLangfile As String = System.IO.Path.Combine(strPath, languageCode, "StringData.xml")

        Dim defaultLangFile As String = System.IO.Path.Combine(strPath, "StringData.xml")

        ' Assigned first so it remains the choice when neither local file exists; it is not
        ' checked for existence, so a missing file makes XmlReader.Create throw.
        pathToLanguageFolder = CyrofenDraw.Application.LanguagePath + "\Components\BorderandGrommet\StringData.xml"

        If System.IO.File.Exists(customLangfile) Then
            pathToLanguageFolder = customLangfile
        ElseIf System.IO.File.Exists(defaultLangFile) Then
            pathToLanguageFolder = defaultLangFile
        End If

        Using reader As XmlReader = XmlReader.Create(pathToLanguageFolder)
            While reader.Read()

            ' Jumps to the next category element; when none remain, the reader reaches the end,
            ' reader("key") is Nothing, no branch matches, and Read ends the loop.
            reader.ReadToFollowing("category")

            ' Key matching is exact and case-sensitive; categories with other keys are skipped,
            ' and a repeated key appends its strings again to the same list.
            If reader("key") = "Border_and_Grommet_title" Then

                ' The subtree reader is limited to this category, so string elements from other
                ' categories cannot be read here; closing it leaves the outer reader on this
                ' category's end tag, ready for the next search.
                Dim subTree = reader.ReadSubtree()

                While subTree.Read()

                    ' Moves to the next string element; where none follows, no value attribute is
                    ' found and the Nothing check skips it, so values keep document order and list
                    ' indexes match string positions.
                    subTree.ReadToDescendant("string")
                    Dim myValue1 As String = subTree("value")
                    If myValue1 IsNot Nothing Then
                        Border_and_Grommet_title.Add(myValue1)
                    End If
                End While
                subTree.Close()

            ElseIf reader("key") = "Border_and_Grommet_label" Then

                Dim subTree = reader.ReadSubtree()

                While subTree.Read()

                    subTree.ReadToDescendant("string")
                    Dim myValue2 As String = subTree("value")
                    If myValue2 IsNot Nothing Then
                        Border_and_Grommet_label.Add(myValue2)
                    End If
                End While
                subTree.Close()

            ElseIf reader("key") = "Border_and_Grommet_Tooltip" Then

                Dim subTree = reader.ReadSubtree()

                While subTree.Read()

                    subTree.ReadToDescendant("string")
                    Dim myValue2 As String = subTree("value")
                    If myValue2 IsNot Nothing Then
                        Border_and_Grommet_Tooltip.Add(myValue2)
                    End If
                End While
                subTree.Close()

            ElseIf reader("key") = "Border_and_Grommet_button" Then

                Dim subTree = reader.ReadSubtree()

                While subTree.Read()

                    subTree.ReadToDescendant("string")
                    Dim myValue2 As String = subTree("value")
                    If myValue2 IsNot Nothing Then
                        Border_and_Grommet_button.Add(myValue2)
                    End If
                End While
                subTree.Close()

            ElseIf reader("key") = "Border_and_Grommet_Internals" Then

                Dim subTree = reader.ReadSubtree()

                While subTree.Read()

                    subTree.ReadToDescendant("string")
                    Dim myValue2 As String = subTree("value")
                    If myValue2 IsNot Nothing Then
                        Border_and_Grommet_Internals.Add(myValue2)
                    End If
                End While
                subTree.Close()

            ElseIf reader("key") = "Border_and_Grommet_units" Then

                Dim subTree = reader.ReadSubtree()

                While subTree.Read()

                    subTree.ReadToDescendant("string")
                    Dim myValue2 As String = subTree("value")
                    If myValue2 IsNot Nothing Then
                        Border_and_Grommet_units.Add(myValue2)
                    End If
                End While
                subTree.Close()

            End If
            End While
        End Using

        Return 0

    End Function

    Public Property DataSource() As TALNENIX.AddonDataSource
        ' The DataSource prop provides access
        ' to the data source instance
        Get
            ' GetValue returns Object, so the stored value is cast back; it is Nothing until set.
            Return CType(GetValue(DataSourceProperty), TALNENIX.AddonDataSource)
        End Get
        Set(ByVal value As TALNENIX.AddonDataSource)
            SetValue(DataSourceProperty, value)
        End Set
    End Property

End Class
End Namespace
