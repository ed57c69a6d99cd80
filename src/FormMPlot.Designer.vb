Imports System.Math
Partial Class FormMPlot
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
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPlot As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFileClose As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOption As System.Windows.Forms.MenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Menucolor As System.Windows.Forms.MenuItem
    Friend WithEvents TimerPlot As System.Windows.Forms.Timer
    Friend WithEvents SaveFileDialog2 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuHelpZoom As System.Windows.Forms.MenuItem
    Friend WithEvents MenuTimeSlice As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpTimeSlice As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpKeys As System.Windows.Forms.MenuItem
    Friend WithEvents MenuReplot As System.Windows.Forms.MenuItem
    Friend WithEvents MenuZoom As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelpStatistics As System.Windows.Forms.MenuItem

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuSave = New System.Windows.Forms.MenuItem
        Me.MenuFileClose = New System.Windows.Forms.MenuItem
        Me.MenuPlot = New System.Windows.Forms.MenuItem
        Me.MenuOption = New System.Windows.Forms.MenuItem
        Me.Menucolor = New System.Windows.Forms.MenuItem
        Me.MenuTimeSlice = New System.Windows.Forms.MenuItem
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.MenuHelpZoom = New System.Windows.Forms.MenuItem
        Me.MenuHelpTimeSlice = New System.Windows.Forms.MenuItem
        Me.MenuHelpStatistics = New System.Windows.Forms.MenuItem
        Me.MenuHelpKeys = New System.Windows.Forms.MenuItem
        Me.MenuReplot = New System.Windows.Forms.MenuItem
        Me.MenuZoom = New System.Windows.Forms.MenuItem
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.TimerPlot = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileDialog2 = New System.Windows.Forms.SaveFileDialog
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuPlot, Me.MenuHelp, Me.MenuReplot, Me.MenuZoom})
        '
        'MenuFile
        '
        Me.MenuFile.Index = 0
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuSave, Me.MenuFileClose})
        Me.MenuFile.Text = "File"
        '
        'MenuSave
        '
        Me.MenuSave.Index = 0
        Me.MenuSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.MenuSave.Text = "Save"
        '
        'MenuFileClose
        '
        Me.MenuFileClose.Index = 1
        Me.MenuFileClose.Shortcut = System.Windows.Forms.Shortcut.CtrlW
        Me.MenuFileClose.Text = "Close"
        '
        'MenuPlot
        '
        Me.MenuPlot.Index = 1
        Me.MenuPlot.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuOption, Me.Menucolor, Me.MenuTimeSlice})
        Me.MenuPlot.Text = "plot"
        '
        'MenuOption
        '
        Me.MenuOption.Index = 0
        Me.MenuOption.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.MenuOption.Text = "Option"
        '
        'Menucolor
        '
        Me.Menucolor.Index = 1
        Me.Menucolor.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.Menucolor.Text = "Show Color"
        '
        'MenuTimeSlice
        '
        Me.MenuTimeSlice.Index = 2
        Me.MenuTimeSlice.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me.MenuTimeSlice.Text = "TimeSlice"
        '
        'MenuHelp
        '
        Me.MenuHelp.Index = 2
        Me.MenuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHelpZoom, Me.MenuHelpTimeSlice, Me.MenuHelpStatistics, Me.MenuHelpKeys})
        Me.MenuHelp.Shortcut = System.Windows.Forms.Shortcut.CtrlH
        Me.MenuHelp.Text = "Help"
        '
        'MenuHelpZoom
        '
        Me.MenuHelpZoom.Index = 0
        Me.MenuHelpZoom.Text = "Zoom"
        '
        'MenuHelpTimeSlice
        '
        Me.MenuHelpTimeSlice.Index = 1
        Me.MenuHelpTimeSlice.Text = "TimeSlice"
        '
        'MenuHelpStatistics
        '
        Me.MenuHelpStatistics.Index = 2
        Me.MenuHelpStatistics.Text = "Statistics"
        '
        'MenuHelpKeys
        '
        Me.MenuHelpKeys.Index = 3
        Me.MenuHelpKeys.Text = "Keys"
        '
        'MenuReplot
        '
        Me.MenuReplot.Index = 3
        Me.MenuReplot.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.MenuReplot.Text = "Replot"
        '
        'MenuZoom
        '
        Me.MenuZoom.Index = 4
        Me.MenuZoom.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.MenuZoom.Text = "Zoom is Off"
        '
        'TimerPlot
        '
        Me.TimerPlot.Interval = 60000
        '
        'FormMPlot
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(884, 575)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Menu = Me.MainMenu1
        Me.Name = "FormMPlot"
        Me.Text = "Multi Plot"
        Me.ResumeLayout(False)

    End Sub

End Class
