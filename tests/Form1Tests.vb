' Form1 as Sub Main creates it. The runner hands this test domain PlugInsVB.exe.config, the file
' the program reads at start and writes on close (see README); each test puts it back afterwards.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Path of the config file this test domain reads, set by the runner; every read and write
    ''' below goes to this file.
    ''' </summary>
    Private ReadOnly ConfigFile As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
    ''' <summary>
    ''' Captured when the instance is built, before the test runs; xUnit builds a new instance for
    ''' each test, so each snapshot is the untouched file.
    ''' </summary>
    Private ReadOnly OriginalConfig As String = IO.File.ReadAllText(ConfigFile)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the content even when a test deleted the file, since WriteAllText recreates it.
        IO.File.WriteAllText(ConfigFile, OriginalConfig)
    End Sub

    <Fact>
    Public Sub StartsWithTitleAndFileAndToolsMenus()
        Using form As New Form1()
            Assert.Equal("A Typical Windows Forms Application", form.Text)
            Assert.Equal("&File", form.Menu.MenuItems(0).Text)
            Assert.Equal("E&xit", form.Menu.MenuItems(0).MenuItems(0).Text)
            Assert.Equal("&Tools", form.Menu.MenuItems(1).Text)
            Assert.Equal("&Standard tool", form.Menu.MenuItems(1).MenuItems(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ToolsListsPlugInRowsBelowASeparatorInConfigOrder()
        ' Reads the expected plug-in rows straight from the XML, independently of the program's
        ' DataSet handling.
        Dim doc As New Xml.XmlDocument()
        doc.Load(ConfigFile)
        Dim rows As Xml.XmlNodeList = doc.SelectNodes("configuration/TypicalWinFormsApp/PlugIns/MenuTools")
        Using form As New Form1()
            Dim tools As Menu.MenuItemCollection = form.Menu.MenuItems(1).MenuItems
            ' Index 0 is Standard tool and index 1 the separator, so plug-ins start at 2; with
            ' three rows the menu must hold five items.
            Assert.Equal(2 + rows.Count, tools.Count)
            Assert.Equal("-", tools(1).Text)
            For row As Integer = 0 To rows.Count - 1
                Dim item As DynamicMenuItem = Assert.IsType(Of DynamicMenuItem)(tools(row + 2))
                Dim expected As Xml.XmlAttributeCollection = rows(row).Attributes
                ' Compares as arrays so one assertion checks text, assembly and class together.
                Assert.Equal({expected("Text").Value, expected("Assembly").Value, expected("Class").Value}, {item.Text, item.AssemblyName, item.ClassName})
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PlugInsSectionWithoutRowsLeavesStandardToolAlone()
        ' RemoveAll clears the child rows and attributes but keeps the PlugIns element itself, so
        ' the section still exists.
        EmptyInConfig("configuration/TypicalWinFormsApp/PlugIns")
        ' Index 1 of StartAgain's result is the Tools menu count; one means no separator and no
        ' plug-ins.
        Assert.Equal(1, StartAgain()(1))
    End Sub

    <Fact>
    Public Sub ClosingAddsThenUpdatesPositionAndSize()
        ' With appSettings emptied, the first close must add both keys and the second must update
        ' them; the counts of one catch duplicates.
        EmptyInConfig("configuration/appSettings")
        Dim doc As New Xml.XmlDocument()
        For Each bounds As Rectangle In {New Rectangle(120, 80, 400, 250), New Rectangle(130, 90, 410, 260)}
            ' Uses the bounds the form actually took, which may differ from the requested ones.
            Dim saved As Rectangle = CloseAt(bounds)
            doc.Load(ConfigFile)
            Dim position As Xml.XmlNodeList = doc.SelectNodes("configuration/appSettings/add[@key='LastLeftTopPosition']")
            Dim size As Xml.XmlNodeList = doc.SelectNodes("configuration/appSettings/add[@key='LastSize']")
            Assert.Equal(1, position.Count)
            Assert.Equal(1, size.Count)
            Assert.Equal(saved.Left & "," & saved.Top, position(0).Attributes("value").Value)
            Assert.Equal(saved.Width & "," & saved.Height, size(0).Attributes("value").Value)
        Next
        ' Without its config file the program closes cleanly and writes none.
        IO.File.Delete(ConfigFile)
        CloseAt(New Rectangle(120, 80, 400, 250))
        Assert.False(IO.File.Exists(ConfigFile))
    End Sub

    <Fact>
    Public Sub OpensWhereItWasLastClosed()
        ' The bounds saved on close must equal the bounds of a fresh form started in a new domain.
        Assert.Equal(CloseAt(New Rectangle(140, 100, 420, 270)), StartAgain()(0))
    End Sub

    Private Sub EmptyInConfig(ByVal path As String)
        Dim doc As New Xml.XmlDocument()
        doc.Load(ConfigFile)
        ' SelectSingleNode returns Nothing for a missing path, so this throws.
        doc.SelectSingleNode(path).RemoveAll()
        doc.Save(ConfigFile)
    End Sub

    Private Shared Function CloseAt(ByVal bounds As Rectangle) As Rectangle
        ' Shown so that Close goes through the form's closing steps; Bounds is read before Close
        ' because closing a form shown this way disposes it.
        Dim form As New Form1()
        form.Show()
        form.Bounds = bounds
        CloseAt = form.Bounds
        form.Close()
    End Function

    ' Config sections are read once a domain, so the program's next start gets a domain of its own.
    Private Shared Function StartAgain() As Object()
        ' Passing the current setup information makes the new domain read the same config file.
        Dim domain As AppDomain = AppDomain.CreateDomain("next start", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' The result array crosses back by value; Rectangle and Integer are serializable.
            Return DirectCast(domain.CreateInstanceAndUnwrap(GetType(NextStart).Assembly.FullName, GetType(NextStart).FullName), NextStart).Open()
        Finally
            ' In Finally so the domain is unloaded even when Open throws.
            AppDomain.Unload(domain)
        End Try
    End Function

    ''' <summary>
    ''' MarshalByRefObject makes the call run inside the new domain through a proxy.
    ''' </summary>
    Public Class NextStart
        Inherits MarshalByRefObject

        ' The opened form's bounds and the number of entries in its Tools menu.
        Public Function Open() As Object()
            Using form As New Form1()
                form.Show()
                Return New Object() {form.Bounds, form.Menu.MenuItems(1).MenuItems.Count}
            End Using
        End Function
    End Class

End Class
