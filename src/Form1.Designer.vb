<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnPressed = New System.Windows.Forms.Button()
        Me.txtEntry2 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtEntry5 = New System.Windows.Forms.RichTextBox()
        Me.txtEntry3 = New System.Windows.Forms.TextBox()
        Me.txtEntry1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtEntry4 = New System.Windows.Forms.TextBox()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnPressed
        '
        Me.btnPressed.BackColor = System.Drawing.Color.Indigo
        Me.btnPressed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPressed.ForeColor = System.Drawing.SystemColors.Control
        Me.btnPressed.Location = New System.Drawing.Point(81, 262)
        Me.btnPressed.Name = "btnPressed"
        Me.btnPressed.Size = New System.Drawing.Size(257, 29)
        Me.btnPressed.TabIndex = 5
        Me.btnPressed.Text = "Drop, Create and Load Table"
        Me.btnPressed.UseVisualStyleBackColor = False
        '
        'txtEntry2
        '
        Me.txtEntry2.AcceptsReturn = True
        Me.txtEntry2.Location = New System.Drawing.Point(81, 81)
        Me.txtEntry2.Name = "txtEntry2"
        Me.txtEntry2.Size = New System.Drawing.Size(257, 20)
        Me.txtEntry2.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 81)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Pwd"
        '
        'txtEntry5
        '
        Me.txtEntry5.Location = New System.Drawing.Point(81, 297)
        Me.txtEntry5.Name = "txtEntry5"
        Me.txtEntry5.Size = New System.Drawing.Size(510, 79)
        Me.txtEntry5.TabIndex = 6
        Me.txtEntry5.Text = ""
        '
        'txtEntry3
        '
        Me.txtEntry3.Location = New System.Drawing.Point(81, 107)
        Me.txtEntry3.Name = "txtEntry3"
        Me.txtEntry3.Size = New System.Drawing.Size(257, 20)
        Me.txtEntry3.TabIndex = 3
        '
        'txtEntry1
        '
        Me.txtEntry1.Location = New System.Drawing.Point(81, 55)
        Me.txtEntry1.Name = "txtEntry1"
        Me.txtEntry1.Size = New System.Drawing.Size(257, 20)
        Me.txtEntry1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 107)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Table"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(26, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Uid"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 297)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Messages"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(800, 24)
        Me.MenuStrip1.TabIndex = 12
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.SettingsToolStripMenuItem.Text = "Settings"
        Me.SettingsToolStripMenuItem.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtEntry4
        '
        Me.txtEntry4.Location = New System.Drawing.Point(81, 148)
        Me.txtEntry4.MaxLength = 0
        Me.txtEntry4.Multiline = True
        Me.txtEntry4.Name = "txtEntry4"
        Me.txtEntry4.Size = New System.Drawing.Size(282, 77)
        Me.txtEntry4.TabIndex = 13
        Me.txtEntry4.Text = "Paste   Excel    Here" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1           2           3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "4" &
    "           5           27       " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.txtEntry4)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtEntry1)
        Me.Controls.Add(Me.txtEntry3)
        Me.Controls.Add(Me.txtEntry5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtEntry2)
        Me.Controls.Add(Me.btnPressed)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = resources.GetString("$this.Text")
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnPressed As Button
    Friend WithEvents txtEntry2 As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txtEntry5 As RichTextBox
    Friend WithEvents txtEntry3 As TextBox
    Friend WithEvents txtEntry1 As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents txtEntry4 As TextBox
End Class
