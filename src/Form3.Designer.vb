<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form3
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents ntInc As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OuvrirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BordureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PolaroidToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptimiserToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PleinÉcranToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LangueToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnglishToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FrenchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AProposToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuitterToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer_Wallpaper As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ntInc = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OuvrirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BordureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PolaroidToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimiserToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PleinÉcranToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LangueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnglishToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FrenchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AProposToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuitterToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer_Wallpaper = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'ntInc
        '
        Me.ntInc.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ntInc.Text = "CyneDor"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OuvrirToolStripMenuItem, Me.ModeToolStripMenuItem, Me.LangueToolStripMenuItem, Me.AProposToolStripMenuItem, Me.QuitterToolStripMenuItem2})
        Me.ModeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BordureToolStripMenuItem, Me.PolaroidToolStripMenuItem, Me.PileToolStripMenuItem, Me.OptimiserToolStripMenuItem, Me.PleinÉcranToolStripMenuItem})
        Me.LangueToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnglishToolStripMenuItem, Me.FrenchToolStripMenuItem})
        Me.BordureToolStripMenuItem.Tag = 0
        Me.PolaroidToolStripMenuItem.Tag = 1
        Me.PileToolStripMenuItem.Tag = 2
        Me.OptimiserToolStripMenuItem.Tag = 4
        Me.PleinÉcranToolStripMenuItem.Tag = 5
        Me.EnglishToolStripMenuItem.Text = "English"
        Me.FrenchToolStripMenuItem.Text = "French"
        '
        'Form3
        '
        Me.ClientSize = New System.Drawing.Size(120, 40)
        Me.ShowInTaskbar = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.Text = "CyneDor"
        Me.ResumeLayout(False)
    End Sub
End Class
