<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DegToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.小数形式ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpressionTextBox = New System.Windows.Forms.TextBox()
        Me.EqualButton = New System.Windows.Forms.Button()
        Me.ResultLabel = New System.Windows.Forms.Label()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(320, 24)
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DegToolStripMenuItem, Me.小数形式ToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'DegToolStripMenuItem
        '
        Me.DegToolStripMenuItem.CheckOnClick = True
        Me.DegToolStripMenuItem.Name = "DegToolStripMenuItem"
        Me.DegToolStripMenuItem.Text = "Deg"
        '
        '小数形式ToolStripMenuItem
        '
        Me.小数形式ToolStripMenuItem.CheckOnClick = True
        Me.小数形式ToolStripMenuItem.Name = "小数形式ToolStripMenuItem"
        Me.小数形式ToolStripMenuItem.Text = "小数形式"
        '
        'ExpressionTextBox
        '
        Me.ExpressionTextBox.Location = New System.Drawing.Point(12, 36)
        Me.ExpressionTextBox.Name = "ExpressionTextBox"
        Me.ExpressionTextBox.Size = New System.Drawing.Size(250, 20)
        '
        'EqualButton
        '
        Me.EqualButton.Location = New System.Drawing.Point(268, 34)
        Me.EqualButton.Name = "EqualButton"
        Me.EqualButton.Size = New System.Drawing.Size(40, 23)
        Me.EqualButton.Text = "="
        '
        'ResultLabel
        '
        Me.ResultLabel.AutoSize = True
        Me.ResultLabel.Location = New System.Drawing.Point(12, 68)
        Me.ResultLabel.Name = "ResultLabel"
        '
        'Main
        '
        Me.AcceptButton = Me.EqualButton
        Me.ClientSize = New System.Drawing.Size(320, 100)
        Me.Controls.Add(Me.ResultLabel)
        Me.Controls.Add(Me.EqualButton)
        Me.Controls.Add(Me.ExpressionTextBox)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Main"
        Me.Text = "Calculator"
        Me.TopMost = True
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DegToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 小数形式ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpressionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EqualButton As System.Windows.Forms.Button
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
End Class
