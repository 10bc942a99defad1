<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RushHour
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.CardSet_Selection = New System.Windows.Forms.NumericUpDown
        Me.CardSet_Selection_Label = New System.Windows.Forms.Label
        Me.Game_Selection_Label = New System.Windows.Forms.Label
        Me.Game_Selection = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.mainMenu1.MenuItems.Add(Me.MenuItem10)
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem1.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem1.Text = "Menu"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "Exit"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "Reset current game"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "Reset all"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "-"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "about RushHour"
        '
        'MenuItem10
        '
        Me.MenuItem10.Text = "..."
        '
        'CardSet_Selection
        '
        Me.CardSet_Selection.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CardSet_Selection.Location = New System.Drawing.Point(24, 0)
        Me.CardSet_Selection.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.CardSet_Selection.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CardSet_Selection.Name = "CardSet_Selection"
        Me.CardSet_Selection.Size = New System.Drawing.Size(44, 22)
        Me.CardSet_Selection.TabIndex = 0
        Me.CardSet_Selection.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CardSet_Selection_Label
        '
        Me.CardSet_Selection_Label.ForeColor = System.Drawing.Color.Black
        Me.CardSet_Selection_Label.Location = New System.Drawing.Point(3, 2)
        Me.CardSet_Selection_Label.Name = "CardSet_Selection_Label"
        Me.CardSet_Selection_Label.Size = New System.Drawing.Size(26, 20)
        Me.CardSet_Selection_Label.Text = "set"
        '
        'Game_Selection_Label
        '
        Me.Game_Selection_Label.ForeColor = System.Drawing.Color.Black
        Me.Game_Selection_Label.Location = New System.Drawing.Point(74, 2)
        Me.Game_Selection_Label.Name = "Game_Selection_Label"
        Me.Game_Selection_Label.Size = New System.Drawing.Size(43, 20)
        Me.Game_Selection_Label.Text = "Game"
        '
        'Game_Selection
        '
        Me.Game_Selection.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Game_Selection.Location = New System.Drawing.Point(110, 0)
        Me.Game_Selection.Maximum = New Decimal(New Integer() {40, 0, 0, 0})
        Me.Game_Selection.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Game_Selection.Name = "Game_Selection"
        Me.Game_Selection.Size = New System.Drawing.Size(54, 22)
        Me.Game_Selection.TabIndex = 3
        Me.Game_Selection.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.LightGray
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(110, 248)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 20)
        Me.Label1.Text = "www.puzzlesite.example"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RushHour
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Game_Selection)
        Me.Controls.Add(Me.CardSet_Selection)
        Me.Controls.Add(Me.Game_Selection_Label)
        Me.Controls.Add(Me.CardSet_Selection_Label)
        Me.ForeColor = System.Drawing.Color.White
        Me.Menu = Me.mainMenu1
        Me.Name = "RushHour"
        Me.Text = "RushHour v4.3"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CardSet_Selection As System.Windows.Forms.NumericUpDown
    Friend WithEvents CardSet_Selection_Label As System.Windows.Forms.Label
    Friend WithEvents Game_Selection_Label As System.Windows.Forms.Label
    Friend WithEvents Game_Selection As System.Windows.Forms.NumericUpDown
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem

End Class
