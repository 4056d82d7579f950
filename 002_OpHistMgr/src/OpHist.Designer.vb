<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpHist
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OpHist))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.updateButton = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.typeLabel = New System.Windows.Forms.Label()
        Me.textLabel = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.colorLabel = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SliceList = New System.Windows.Forms.ListBox()
        Me.CfgList = New System.Windows.Forms.ListBox()
        Me.ParamList = New System.Windows.Forms.ListBox()
        Me.ProfileList = New System.Windows.Forms.ListBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.stateNumProcsLabel = New System.Windows.Forms.Label()
        Me.stateDescriptionLabel = New System.Windows.Forms.Label()
        Me.stateTriggerLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.StateList = New System.Windows.Forms.ListBox()
        Me.StatesList = New System.Windows.Forms.ListBox()
        Me.ProcList = New System.Windows.Forms.ListBox()
        Me.contextCombo = New System.Windows.Forms.ComboBox()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditSliceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditTrendParametersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip4 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddNewViewerConfigurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.ContextMenuStrip4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.updateButton)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.contextCombo)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(548, 553)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "State Browsing"
        '
        'updateButton
        '
        Me.updateButton.Location = New System.Drawing.Point(455, 19)
        Me.updateButton.Name = "updateButton"
        Me.updateButton.Size = New System.Drawing.Size(86, 29)
        Me.updateButton.TabIndex = 10
        Me.updateButton.Text = "Update DB"
        Me.updateButton.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.typeLabel)
        Me.GroupBox3.Controls.Add(Me.textLabel)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.colorLabel)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.SliceList)
        Me.GroupBox3.Controls.Add(Me.CfgList)
        Me.GroupBox3.Controls.Add(Me.ParamList)
        Me.GroupBox3.Controls.Add(Me.ProfileList)
        Me.GroupBox3.Location = New System.Drawing.Point(7, 256)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(534, 283)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Operation History Viewing Configurations"
        '
        'typeLabel
        '
        Me.typeLabel.AutoSize = True
        Me.typeLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.typeLabel.Location = New System.Drawing.Point(484, 215)
        Me.typeLabel.Name = "typeLabel"
        Me.typeLabel.Size = New System.Drawing.Size(30, 15)
        Me.typeLabel.TabIndex = 21
        Me.typeLabel.Text = "slice"
        '
        'textLabel
        '
        Me.textLabel.AutoSize = True
        Me.textLabel.Location = New System.Drawing.Point(400, 193)
        Me.textLabel.Name = "textLabel"
        Me.textLabel.Size = New System.Drawing.Size(114, 13)
        Me.textLabel.TabIndex = 15
        Me.textLabel.Text = "profile slice display text"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(397, 240)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 13)
        Me.Label9.TabIndex = 14
        Me.Label9.Text = "slice color :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(423, 217)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "type :"
        '
        'colorLabel
        '
        Me.colorLabel.AutoSize = True
        Me.colorLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.colorLabel.Location = New System.Drawing.Point(485, 240)
        Me.colorLabel.Name = "colorLabel"
        Me.colorLabel.Size = New System.Drawing.Size(30, 15)
        Me.colorLabel.TabIndex = 11
        Me.colorLabel.Text = "       "
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(357, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(117, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Procedures in Slice"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(187, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(117, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Profile Slice Names"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 115)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(159, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Machine Parameter Trends"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(11, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Configurations"
        '
        'SliceList
        '
        Me.SliceList.FormattingEnabled = True
        Me.SliceList.Location = New System.Drawing.Point(355, 38)
        Me.SliceList.Name = "SliceList"
        Me.SliceList.Size = New System.Drawing.Size(159, 147)
        Me.SliceList.TabIndex = 6
        '
        'CfgList
        '
        Me.CfgList.FormattingEnabled = True
        Me.CfgList.Location = New System.Drawing.Point(11, 37)
        Me.CfgList.Name = "CfgList"
        Me.CfgList.Size = New System.Drawing.Size(160, 69)
        Me.CfgList.TabIndex = 5
        '
        'ParamList
        '
        Me.ParamList.FormattingEnabled = True
        Me.ParamList.Location = New System.Drawing.Point(9, 131)
        Me.ParamList.Name = "ParamList"
        Me.ParamList.Size = New System.Drawing.Size(159, 121)
        Me.ParamList.TabIndex = 4
        '
        'ProfileList
        '
        Me.ProfileList.FormattingEnabled = True
        Me.ProfileList.Location = New System.Drawing.Point(187, 37)
        Me.ProfileList.Name = "ProfileList"
        Me.ProfileList.Size = New System.Drawing.Size(157, 212)
        Me.ProfileList.TabIndex = 3
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.stateNumProcsLabel)
        Me.GroupBox2.Controls.Add(Me.stateDescriptionLabel)
        Me.GroupBox2.Controls.Add(Me.stateTriggerLabel)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.StateList)
        Me.GroupBox2.Controls.Add(Me.StatesList)
        Me.GroupBox2.Controls.Add(Me.ProcList)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 55)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(535, 192)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "States and Procedures"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(358, 172)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(113, 13)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "number of procedures:"
        '
        'stateNumProcsLabel
        '
        Me.stateNumProcsLabel.AutoSize = True
        Me.stateNumProcsLabel.Location = New System.Drawing.Point(482, 173)
        Me.stateNumProcsLabel.Name = "stateNumProcsLabel"
        Me.stateNumProcsLabel.Size = New System.Drawing.Size(13, 13)
        Me.stateNumProcsLabel.TabIndex = 13
        Me.stateNumProcsLabel.Text = "1"
        '
        'stateDescriptionLabel
        '
        Me.stateDescriptionLabel.AutoSize = True
        Me.stateDescriptionLabel.Location = New System.Drawing.Point(357, 151)
        Me.stateDescriptionLabel.Name = "stateDescriptionLabel"
        Me.stateDescriptionLabel.Size = New System.Drawing.Size(84, 13)
        Me.stateDescriptionLabel.TabIndex = 12
        Me.stateDescriptionLabel.Text = "state description"
        '
        'stateTriggerLabel
        '
        Me.stateTriggerLabel.AutoSize = True
        Me.stateTriggerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stateTriggerLabel.Location = New System.Drawing.Point(357, 131)
        Me.stateTriggerLabel.Name = "stateTriggerLabel"
        Me.stateTriggerLabel.Size = New System.Drawing.Size(95, 13)
        Me.stateTriggerLabel.TabIndex = 11
        Me.stateTriggerLabel.Text = "selected state :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(352, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(119, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "States in Procedure"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(183, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Configured Procedures"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Configured States"
        '
        'StateList
        '
        Me.StateList.FormattingEnabled = True
        Me.StateList.Location = New System.Drawing.Point(355, 39)
        Me.StateList.Name = "StateList"
        Me.StateList.Size = New System.Drawing.Size(159, 82)
        Me.StateList.TabIndex = 2
        '
        'StatesList
        '
        Me.StatesList.FormattingEnabled = True
        Me.StatesList.Location = New System.Drawing.Point(9, 39)
        Me.StatesList.Name = "StatesList"
        Me.StatesList.Size = New System.Drawing.Size(162, 147)
        Me.StatesList.TabIndex = 7
        '
        'ProcList
        '
        Me.ProcList.FormattingEnabled = True
        Me.ProcList.Location = New System.Drawing.Point(187, 39)
        Me.ProcList.Name = "ProcList"
        Me.ProcList.Size = New System.Drawing.Size(157, 147)
        Me.ProcList.TabIndex = 1
        '
        'contextCombo
        '
        Me.contextCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.contextCombo.FormattingEnabled = True
        Me.contextCombo.Location = New System.Drawing.Point(18, 28)
        Me.contextCombo.Name = "contextCombo"
        Me.contextCombo.Size = New System.Drawing.Size(160, 21)
        Me.contextCombo.Sorted = True
        Me.contextCombo.TabIndex = 0
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(138, 26)
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.EditToolStripMenuItem.Text = "Edit States"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditSliceToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(128, 26)
        '
        'EditSliceToolStripMenuItem
        '
        Me.EditSliceToolStripMenuItem.Name = "EditSliceToolStripMenuItem"
        Me.EditSliceToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.EditSliceToolStripMenuItem.Text = "Edit Slice"
        '
        'ContextMenuStrip3
        '
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditTrendParametersToolStripMenuItem})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip3"
        Me.ContextMenuStrip3.Size = New System.Drawing.Size(193, 26)
        '
        'EditTrendParametersToolStripMenuItem
        '
        Me.EditTrendParametersToolStripMenuItem.Name = "EditTrendParametersToolStripMenuItem"
        Me.EditTrendParametersToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.EditTrendParametersToolStripMenuItem.Text = "Edit Trend Parameters"
        '
        'ContextMenuStrip4
        '
        Me.ContextMenuStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewViewerConfigurationToolStripMenuItem})
        Me.ContextMenuStrip4.Name = "ContextMenuStrip4"
        Me.ContextMenuStrip4.Size = New System.Drawing.Size(232, 26)
        '
        'AddNewViewerConfigurationToolStripMenuItem
        '
        Me.AddNewViewerConfigurationToolStripMenuItem.Name = "AddNewViewerConfigurationToolStripMenuItem"
        Me.AddNewViewerConfigurationToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.AddNewViewerConfigurationToolStripMenuItem.Text = "Add New Viewer Configuration"
        '
        'OpHist
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 577)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "OpHist"
        Me.Text = "Operation History and State Server Database Manager"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.ContextMenuStrip4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents contextCombo As System.Windows.Forms.ComboBox
    Friend WithEvents StateList As System.Windows.Forms.ListBox
    Friend WithEvents ProcList As System.Windows.Forms.ListBox
    Friend WithEvents ProfileList As System.Windows.Forms.ListBox
    Friend WithEvents ParamList As System.Windows.Forms.ListBox
    Friend WithEvents CfgList As System.Windows.Forms.ListBox
    Friend WithEvents SliceList As System.Windows.Forms.ListBox
    Friend WithEvents StatesList As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents colorLabel As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents textLabel As System.Windows.Forms.Label
    Friend WithEvents stateNumProcsLabel As System.Windows.Forms.Label
    Friend WithEvents stateDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents stateTriggerLabel As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditSliceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents typeLabel As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditTrendParametersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip4 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddNewViewerConfigurationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents updateButton As System.Windows.Forms.Button
End Class
