<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class slicesEditor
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.addProcButton = New System.Windows.Forms.Button()
        Me.removeStateBox = New System.Windows.Forms.CheckBox()
        Me.procCombo = New System.Windows.Forms.ComboBox()
        Me.procList = New System.Windows.Forms.ListBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.sliceBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.colorLabel = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.typeCombo = New System.Windows.Forms.ComboBox()
        Me.colorButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(362, 274)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(366, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 13)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "available procedures"
        '
        'addProcButton
        '
        Me.addProcButton.Location = New System.Drawing.Point(434, 70)
        Me.addProcButton.Name = "addProcButton"
        Me.addProcButton.Size = New System.Drawing.Size(52, 20)
        Me.addProcButton.TabIndex = 21
        Me.addProcButton.Text = "<- Add"
        Me.addProcButton.UseVisualStyleBackColor = True
        '
        'removeStateBox
        '
        Me.removeStateBox.AutoSize = True
        Me.removeStateBox.Location = New System.Drawing.Point(155, 126)
        Me.removeStateBox.Name = "removeStateBox"
        Me.removeStateBox.Size = New System.Drawing.Size(61, 17)
        Me.removeStateBox.TabIndex = 20
        Me.removeStateBox.Text = "remove"
        Me.removeStateBox.UseVisualStyleBackColor = True
        '
        'procCombo
        '
        Me.procCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.procCombo.FormattingEnabled = True
        Me.procCombo.Location = New System.Drawing.Point(366, 37)
        Me.procCombo.Name = "procCombo"
        Me.procCombo.Size = New System.Drawing.Size(120, 21)
        Me.procCombo.TabIndex = 19
        '
        'procList
        '
        Me.procList.FormattingEnabled = True
        Me.procList.Location = New System.Drawing.Point(232, 37)
        Me.procList.Name = "procList"
        Me.procList.Size = New System.Drawing.Size(127, 56)
        Me.procList.TabIndex = 18
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "type"
        '
        'sliceBox
        '
        Me.sliceBox.Location = New System.Drawing.Point(53, 38)
        Me.sliceBox.Name = "sliceBox"
        Me.sliceBox.Size = New System.Drawing.Size(163, 20)
        Me.sliceBox.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(229, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "associated Procedures"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(83, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "selected Slice"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(22, 13)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "tag"
        '
        'ColorDialog1
        '
        Me.ColorDialog1.FullOpen = True
        '
        'colorLabel
        '
        Me.colorLabel.AutoSize = True
        Me.colorLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.colorLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.colorLabel.Location = New System.Drawing.Point(53, 96)
        Me.colorLabel.Name = "colorLabel"
        Me.colorLabel.Size = New System.Drawing.Size(55, 22)
        Me.colorLabel.TabIndex = 24
        Me.colorLabel.Text = "           "
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(30, 13)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "color"
        '
        'typeCombo
        '
        Me.typeCombo.FormattingEnabled = True
        Me.typeCombo.Location = New System.Drawing.Point(115, 67)
        Me.typeCombo.Name = "typeCombo"
        Me.typeCombo.Size = New System.Drawing.Size(101, 21)
        Me.typeCombo.TabIndex = 26
        '
        'colorButton
        '
        Me.colorButton.Location = New System.Drawing.Point(117, 94)
        Me.colorButton.Name = "colorButton"
        Me.colorButton.Size = New System.Drawing.Size(52, 26)
        Me.colorButton.TabIndex = 27
        Me.colorButton.Text = "change"
        Me.colorButton.UseVisualStyleBackColor = True
        '
        'slicesEditor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(520, 315)
        Me.Controls.Add(Me.colorButton)
        Me.Controls.Add(Me.typeCombo)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.colorLabel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.addProcButton)
        Me.Controls.Add(Me.removeStateBox)
        Me.Controls.Add(Me.procCombo)
        Me.Controls.Add(Me.procList)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.sliceBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "slicesEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "slicesEditor"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents addProcButton As System.Windows.Forms.Button
    Friend WithEvents removeStateBox As System.Windows.Forms.CheckBox
    Friend WithEvents procCombo As System.Windows.Forms.ComboBox
    Friend WithEvents procList As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents sliceBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents colorLabel As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents typeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents colorButton As Button
End Class
