' Runs a main window that restores its last position and size from appSettings when it loads, and
' writes them back into the .config file next to the executable when it closes. During
' construction it reads the "TypicalWinFormsApp/PlugIns" section as a DataSet and appends one
' Tools menu item for each row of its MenuTools table. Each added item is a DynamicMenuItem that
' carries its row's assembly and class names. All of these items share one click handler, which
' only shows those names in a message box. Settings are stored as comma-separated pairs such as
' "100,50".
Imports System.Reflection

Public Class Form1

    ''' <summary>
    ''' SetupMenu must run after InitializeComponent, because it adds items to menuTools, which the
    ''' designer code creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        SetupMenu()
    End Sub

    <System.STAThread()> Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReadAndApplySettings()
    End Sub

    ''' <summary>
    ''' A missing key leaves the designer's value. A value such as "100,50" splits into "100" and
    ''' "50", giving Location (100,50). A value without a comma makes coords(1) throw, and
    ''' non-numeric text makes Convert.ToInt32 throw.
    ''' </summary>
    Private Sub ReadAndApplySettings()
        Dim Position As String = System.Configuration.ConfigurationSettings.AppSettings("LastLeftTopPosition")
        Dim Size As String = System.Configuration.ConfigurationSettings.AppSettings("LastSize")

        If Not Position Is Nothing Then
            Dim coords() As String = Position.Split(","c)
            Dim left As Integer = Convert.ToInt32(coords(0))
            Dim top As Integer = Convert.ToInt32(coords(1))
            Me.Location = New Point(left, top)
        End If

        If Not Size Is Nothing Then
            Dim coords() As String = Size.Split(","c)
            Dim width As Integer = Convert.ToInt32(coords(0))
            Dim height As Integer = Convert.ToInt32(coords(1))
            Me.Size = New Size(width, height)
        End If
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The path is the assembly's location plus ".config", for example App.exe becomes
        ' App.exe.config, the file appSettings are read from.
        Dim strFileName As String = System.Reflection.Assembly.GetExecutingAssembly.Location()
        strFileName += ".config"

        Dim xmlDoc As New System.Xml.XmlDocument()
        ' With no resolver, loading does not fetch external resources that the file references.
        xmlDoc.XmlResolver = Nothing
        ' Without the configuration file there is nothing to save into.
        If Not System.IO.File.Exists(strFileName) Then
            Return
        End If
        xmlDoc.Load(strFileName)

        Dim nodeName As String
        ' If there is no appSettings section, nothing is saved, and the section is not created.
        Dim appSettings As System.Xml.XmlElement = xmlDoc.SelectSingleNode("configuration/appSettings")
        If appSettings Is Nothing Then
            Return
        End If

        Dim node As System.Xml.XmlElement
        Dim xmlAttValue As System.Xml.XmlAttribute
        Dim xmlAttKey As System.Xml.XmlAttribute
        Dim nodeList As System.Xml.XmlNodeList
        ' A minimized window's own bounds are placeholders, so its normal bounds are saved instead.
        Dim bounds As Rectangle = Me.Bounds
        If Me.WindowState = FormWindowState.Minimized Then
            bounds = Me.RestoreBounds
        End If

        nodeName = "configuration/appSettings/add[@key='LastLeftTopPosition']"
        nodeList = xmlDoc.SelectNodes(nodeName)

        ' Only the first matching entry is updated. Otherwise a new add element is created with
        ' its key and an empty value attribute, so the assignment below always finds a "value"
        ' attribute.
        If nodeList.Count > 0 Then
            node = nodeList(0)
        Else
            node = xmlDoc.CreateElement("add")
            xmlAttKey = xmlDoc.CreateAttribute("key")
            xmlAttKey.Value = "LastLeftTopPosition"
            node.Attributes.SetNamedItem(xmlAttKey)
            xmlAttValue = xmlDoc.CreateAttribute("value")
            node.Attributes.SetNamedItem(xmlAttValue)
            appSettings.AppendChild(node)
        End If

        ' A window at (100,50) is written as "100,50", the form that ReadAndApplySettings splits.
        node.Attributes("value").Value = String.Format("{0},{1}", bounds.Left, bounds.Top)

        nodeName = "configuration/appSettings/add[@key='LastSize']"
        nodeList = xmlDoc.SelectNodes(nodeName)

        If nodeList.Count > 0 Then
            node = nodeList(0)
        Else
            node = xmlDoc.CreateElement("add")
            xmlAttKey = xmlDoc.CreateAttribute("key")
            xmlAttKey.Value = "LastSize"
            node.Attributes.SetNamedItem(xmlAttKey)
            xmlAttValue = xmlDoc.CreateAttribute("value")
            node.Attributes.SetNamedItem(xmlAttValue)
            appSettings.AppendChild(node)
        End If

        ' The size is written as width then height, for example "800,600".
        node.Attributes("value").Value = String.Format("{0},{1}", bounds.Width, bounds.Height)

        ' The file is overwritten in place, and the new values are read back on the next start.
        xmlDoc.Save(strFileName)

    End Sub

#Region " Tools Menu Handling "

    Private Sub SetupMenu()
        ' When the section yields Nothing, the Tools menu keeps only its designer items.
        Dim ds As DataSet = System.Configuration.ConfigurationSettings.GetConfig("TypicalWinFormsApp/PlugIns")
        If Not ds Is Nothing Then
            AddMenuToolsPlugIns(ds)
        End If
    End Sub

    Private Sub menuFileExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFileExit.Click
        Me.Close()
    End Sub

    Private Sub menuToolsStandard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsStandard.Click
        MessageBox.Show("Tools|Standard tool", "Typical WinForms App")
    End Sub

    Private Sub AddMenuToolsPlugIns(ByVal ds As DataSet)
        Dim dt As DataTable = ds.Tables("MenuTools")
        If Not dt Is Nothing Then

            ' add a separator
            If dt.Rows.Count > 0 Then
                ' The separator is added only when there is at least one plug-in row.
                menuTools.MenuItems.Add("-")
            End If

            ' Insertion starts after the current last item, so plug-ins follow the separator in
            ' row order.
            Dim index As Integer = menuTools.MenuItems.Count
            For Each dr As DataRow In dt.Rows
                Dim TempMenuItem As New DynamicMenuItem(dr("Text").ToString(), New EventHandler(AddressOf StdOnClickHandler))
                TempMenuItem.AssemblyName = dr("Assembly").ToString()
                TempMenuItem.ClassName = dr("Class").ToString()
                menuTools.MenuItems.Add(index, TempMenuItem)
                index += 1
            Next
        End If
    End Sub

    Private Sub StdOnClickHandler(ByVal sender As [Object], ByVal e As EventArgs)
        ' The cast holds because this handler is attached only to DynamicMenuItem instances in
        ' AddMenuToolsPlugIns.
        Dim currentMenuItem As DynamicMenuItem = DirectCast(sender, DynamicMenuItem)

        Dim message As String = "Execute a method on class [{0}] from assembly [{1}]"
        message = [String].Format(message, currentMenuItem.ClassName, currentMenuItem.AssemblyName)
        MessageBox.Show(message, currentMenuItem.Text)
    End Sub

#End Region

End Class

''' <summary>
''' A MenuItem that holds the assembly and class names from its configuration row; only
''' StdOnClickHandler reads them.
''' </summary>
Public Class DynamicMenuItem
    Inherits MenuItem
    Public AssemblyName As String
    Public ClassName As String

    Public Sub New(ByVal text As String, ByVal onClick As EventHandler)
        MyBase.New(text, onClick)
    End Sub 'New

End Class 'DynamicMenuItem
