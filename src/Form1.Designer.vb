Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.appMenu = New System.Windows.Forms.MainMenu
        Me.menuFile = New System.Windows.Forms.MenuItem
        Me.menuFileExit = New System.Windows.Forms.MenuItem
        Me.menuTools = New System.Windows.Forms.MenuItem
        Me.menuToolsStandard = New System.Windows.Forms.MenuItem
        '
        'appMenu
        '
        Me.appMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuTools})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFileExit})
        Me.menuFile.Text = "&File"
        '
        'menuFileExit
        '
        Me.menuFileExit.Index = 0
        Me.menuFileExit.Text = "E&xit"
        '
        'menuTools
        '
        Me.menuTools.Index = 1
        Me.menuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuToolsStandard})
        Me.menuTools.Text = "&Tools"
        '
        'menuToolsStandard
        '
        Me.menuToolsStandard.Index = 0
        Me.menuToolsStandard.Text = "&Standard tool"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(464, 177)
        Me.Menu = Me.appMenu
        Me.Name = "Form1"
        Me.Text = "A Typical Windows Forms Application"

    End Sub

    Friend WithEvents appMenu As System.Windows.Forms.MainMenu
    Friend WithEvents menuToolsStandard As System.Windows.Forms.MenuItem
    Friend WithEvents menuTools As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents menuFile As System.Windows.Forms.MenuItem

End Class
