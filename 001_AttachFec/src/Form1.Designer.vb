<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.dbg4Button = New System.Windows.Forms.RadioButton
        Me.dbg3Button = New System.Windows.Forms.RadioButton
        Me.dbg2Button = New System.Windows.Forms.RadioButton
        Me.dbg1Button = New System.Windows.Forms.RadioButton
        Me.dbgButton = New System.Windows.Forms.RadioButton
        Me.cmdSecurity = New System.Windows.Forms.Button
        Me.cmdVersion = New System.Windows.Forms.Button
        Me.cmdTime = New System.Windows.Forms.Button
        Me.cmdModules = New System.Windows.Forms.Button
        Me.cmdStats = New System.Windows.Forms.Button
        Me.cmdConnections = New System.Windows.Forms.Button
        Me.cmdContracts = New System.Windows.Forms.Button
        Me.cmdClients = New System.Windows.Forms.Button
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.sendCmd = New System.Windows.Forms.Button
        Me.cmdFwd = New System.Windows.Forms.Button
        Me.cmdBack = New System.Windows.Forms.Button
        Me.cmdText = New System.Windows.Forms.TextBox
        Me.statusLabel = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.outputText = New System.Windows.Forms.RichTextBox
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.dbg4Button)
        Me.Panel1.Controls.Add(Me.dbg3Button)
        Me.Panel1.Controls.Add(Me.dbg2Button)
        Me.Panel1.Controls.Add(Me.dbg1Button)
        Me.Panel1.Controls.Add(Me.dbgButton)
        Me.Panel1.Controls.Add(Me.cmdSecurity)
        Me.Panel1.Controls.Add(Me.cmdVersion)
        Me.Panel1.Controls.Add(Me.cmdTime)
        Me.Panel1.Controls.Add(Me.cmdModules)
        Me.Panel1.Controls.Add(Me.cmdStats)
        Me.Panel1.Controls.Add(Me.cmdConnections)
        Me.Panel1.Controls.Add(Me.cmdContracts)
        Me.Panel1.Controls.Add(Me.cmdClients)
        Me.Panel1.Controls.Add(Me.cmdHelp)
        Me.Panel1.Controls.Add(Me.sendCmd)
        Me.Panel1.Controls.Add(Me.cmdFwd)
        Me.Panel1.Controls.Add(Me.cmdBack)
        Me.Panel1.Controls.Add(Me.cmdText)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(855, 64)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(589, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "debug level :"
        '
        'dbg4Button
        '
        Me.dbg4Button.AutoSize = True
        Me.dbg4Button.Location = New System.Drawing.Point(814, 36)
        Me.dbg4Button.Name = "dbg4Button"
        Me.dbg4Button.Size = New System.Drawing.Size(31, 17)
        Me.dbg4Button.TabIndex = 17
        Me.dbg4Button.TabStop = True
        Me.dbg4Button.Text = "4"
        Me.dbg4Button.UseVisualStyleBackColor = True
        '
        'dbg3Button
        '
        Me.dbg3Button.AutoSize = True
        Me.dbg3Button.Location = New System.Drawing.Point(777, 36)
        Me.dbg3Button.Name = "dbg3Button"
        Me.dbg3Button.Size = New System.Drawing.Size(31, 17)
        Me.dbg3Button.TabIndex = 16
        Me.dbg3Button.TabStop = True
        Me.dbg3Button.Text = "3"
        Me.dbg3Button.UseVisualStyleBackColor = True
        '
        'dbg2Button
        '
        Me.dbg2Button.AutoSize = True
        Me.dbg2Button.Location = New System.Drawing.Point(740, 37)
        Me.dbg2Button.Name = "dbg2Button"
        Me.dbg2Button.Size = New System.Drawing.Size(31, 17)
        Me.dbg2Button.TabIndex = 15
        Me.dbg2Button.TabStop = True
        Me.dbg2Button.Text = "2"
        Me.dbg2Button.UseVisualStyleBackColor = True
        '
        'dbg1Button
        '
        Me.dbg1Button.AutoSize = True
        Me.dbg1Button.Location = New System.Drawing.Point(703, 37)
        Me.dbg1Button.Name = "dbg1Button"
        Me.dbg1Button.Size = New System.Drawing.Size(31, 17)
        Me.dbg1Button.TabIndex = 14
        Me.dbg1Button.TabStop = True
        Me.dbg1Button.Text = "1"
        Me.dbg1Button.UseVisualStyleBackColor = True
        '
        'dbgButton
        '
        Me.dbgButton.AutoSize = True
        Me.dbgButton.Location = New System.Drawing.Point(660, 37)
        Me.dbgButton.Name = "dbgButton"
        Me.dbgButton.Size = New System.Drawing.Size(37, 17)
        Me.dbgButton.TabIndex = 13
        Me.dbgButton.TabStop = True
        Me.dbgButton.Text = "off"
        Me.dbgButton.UseVisualStyleBackColor = True
        '
        'cmdSecurity
        '
        Me.cmdSecurity.AutoSize = True
        Me.cmdSecurity.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdSecurity.Location = New System.Drawing.Point(523, 32)
        Me.cmdSecurity.MinimumSize = New System.Drawing.Size(60, 25)
        Me.cmdSecurity.Name = "cmdSecurity"
        Me.cmdSecurity.Size = New System.Drawing.Size(60, 25)
        Me.cmdSecurity.TabIndex = 12
        Me.cmdSecurity.Text = "settings"
        Me.cmdSecurity.UseVisualStyleBackColor = True
        '
        'cmdVersion
        '
        Me.cmdVersion.AutoSize = True
        Me.cmdVersion.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdVersion.Location = New System.Drawing.Point(457, 32)
        Me.cmdVersion.MinimumSize = New System.Drawing.Size(60, 25)
        Me.cmdVersion.Name = "cmdVersion"
        Me.cmdVersion.Size = New System.Drawing.Size(60, 25)
        Me.cmdVersion.TabIndex = 11
        Me.cmdVersion.Text = "version"
        Me.cmdVersion.UseVisualStyleBackColor = True
        '
        'cmdTime
        '
        Me.cmdTime.AutoSize = True
        Me.cmdTime.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdTime.Location = New System.Drawing.Point(400, 32)
        Me.cmdTime.MinimumSize = New System.Drawing.Size(50, 25)
        Me.cmdTime.Name = "cmdTime"
        Me.cmdTime.Size = New System.Drawing.Size(50, 25)
        Me.cmdTime.TabIndex = 10
        Me.cmdTime.Text = "time"
        Me.cmdTime.UseVisualStyleBackColor = True
        '
        'cmdModules
        '
        Me.cmdModules.AutoSize = True
        Me.cmdModules.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdModules.Location = New System.Drawing.Point(334, 32)
        Me.cmdModules.MinimumSize = New System.Drawing.Size(60, 25)
        Me.cmdModules.Name = "cmdModules"
        Me.cmdModules.Size = New System.Drawing.Size(60, 25)
        Me.cmdModules.TabIndex = 9
        Me.cmdModules.Text = "modules"
        Me.cmdModules.UseVisualStyleBackColor = True
        '
        'cmdStats
        '
        Me.cmdStats.AutoSize = True
        Me.cmdStats.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdStats.Location = New System.Drawing.Point(278, 32)
        Me.cmdStats.MinimumSize = New System.Drawing.Size(50, 25)
        Me.cmdStats.Name = "cmdStats"
        Me.cmdStats.Size = New System.Drawing.Size(50, 25)
        Me.cmdStats.TabIndex = 8
        Me.cmdStats.Text = "stats"
        Me.cmdStats.UseVisualStyleBackColor = True
        '
        'cmdConnections
        '
        Me.cmdConnections.AutoSize = True
        Me.cmdConnections.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdConnections.Location = New System.Drawing.Point(197, 32)
        Me.cmdConnections.MinimumSize = New System.Drawing.Size(75, 25)
        Me.cmdConnections.Name = "cmdConnections"
        Me.cmdConnections.Size = New System.Drawing.Size(75, 25)
        Me.cmdConnections.TabIndex = 7
        Me.cmdConnections.Text = "connections"
        Me.cmdConnections.UseVisualStyleBackColor = True
        '
        'cmdContracts
        '
        Me.cmdContracts.AutoSize = True
        Me.cmdContracts.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdContracts.Location = New System.Drawing.Point(126, 32)
        Me.cmdContracts.MinimumSize = New System.Drawing.Size(65, 25)
        Me.cmdContracts.Name = "cmdContracts"
        Me.cmdContracts.Size = New System.Drawing.Size(65, 25)
        Me.cmdContracts.TabIndex = 6
        Me.cmdContracts.Text = "contracts"
        Me.cmdContracts.UseVisualStyleBackColor = True
        '
        'cmdClients
        '
        Me.cmdClients.AutoSize = True
        Me.cmdClients.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdClients.Location = New System.Drawing.Point(70, 32)
        Me.cmdClients.MinimumSize = New System.Drawing.Size(50, 25)
        Me.cmdClients.Name = "cmdClients"
        Me.cmdClients.Size = New System.Drawing.Size(50, 25)
        Me.cmdClients.TabIndex = 5
        Me.cmdClients.Text = "clients"
        Me.cmdClients.UseVisualStyleBackColor = True
        '
        'cmdHelp
        '
        Me.cmdHelp.AutoSize = True
        Me.cmdHelp.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdHelp.Location = New System.Drawing.Point(14, 32)
        Me.cmdHelp.MinimumSize = New System.Drawing.Size(50, 25)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(50, 25)
        Me.cmdHelp.TabIndex = 4
        Me.cmdHelp.Text = "help"
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'sendCmd
        '
        Me.sendCmd.AutoSize = True
        Me.sendCmd.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.sendCmd.Location = New System.Drawing.Point(600, 7)
        Me.sendCmd.MinimumSize = New System.Drawing.Size(50, 23)
        Me.sendCmd.Name = "sendCmd"
        Me.sendCmd.Size = New System.Drawing.Size(50, 23)
        Me.sendCmd.TabIndex = 3
        Me.sendCmd.Text = "send"
        Me.sendCmd.UseVisualStyleBackColor = True
        '
        'cmdFwd
        '
        Me.cmdFwd.AutoSize = True
        Me.cmdFwd.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdFwd.Location = New System.Drawing.Point(564, 7)
        Me.cmdFwd.MinimumSize = New System.Drawing.Size(35, 23)
        Me.cmdFwd.Name = "cmdFwd"
        Me.cmdFwd.Size = New System.Drawing.Size(35, 23)
        Me.cmdFwd.TabIndex = 2
        Me.cmdFwd.Text = ">"
        Me.cmdFwd.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.AutoSize = True
        Me.cmdBack.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdBack.Location = New System.Drawing.Point(525, 7)
        Me.cmdBack.MinimumSize = New System.Drawing.Size(35, 23)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(35, 23)
        Me.cmdBack.TabIndex = 1
        Me.cmdBack.Text = "<"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdText
        '
        Me.cmdText.Location = New System.Drawing.Point(14, 9)
        Me.cmdText.Name = "cmdText"
        Me.cmdText.Size = New System.Drawing.Size(508, 20)
        Me.cmdText.TabIndex = 0
        Me.cmdText.Text = "help"
        '
        'statusLabel
        '
        Me.statusLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.statusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.statusLabel.Location = New System.Drawing.Point(0, 430)
        Me.statusLabel.MinimumSize = New System.Drawing.Size(825, 15)
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(855, 15)
        Me.statusLabel.TabIndex = 2
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'outputText
        '
        Me.outputText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.outputText.Location = New System.Drawing.Point(0, 64)
        Me.outputText.Name = "outputText"
        Me.outputText.Size = New System.Drawing.Size(855, 366)
        Me.outputText.TabIndex = 3
        Me.outputText.Text = ""
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(855, 445)
        Me.Controls.Add(Me.outputText)
        Me.Controls.Add(Me.statusLabel)
        Me.Controls.Add(Me.Panel1)
        Me.MaximumSize = New System.Drawing.Size(1200, 600)
        Me.MinimumSize = New System.Drawing.Size(800, 400)
        Me.Name = "Form1"
        Me.Text = "FEC Activity"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdFwd As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdText As System.Windows.Forms.TextBox
    Friend WithEvents cmdVersion As System.Windows.Forms.Button
    Friend WithEvents cmdTime As System.Windows.Forms.Button
    Friend WithEvents cmdModules As System.Windows.Forms.Button
    Friend WithEvents cmdStats As System.Windows.Forms.Button
    Friend WithEvents cmdConnections As System.Windows.Forms.Button
    Friend WithEvents cmdContracts As System.Windows.Forms.Button
    Friend WithEvents cmdClients As System.Windows.Forms.Button
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents sendCmd As System.Windows.Forms.Button
    Friend WithEvents cmdSecurity As System.Windows.Forms.Button
    Friend WithEvents statusLabel As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents outputText As System.Windows.Forms.RichTextBox
    Friend WithEvents dbgButton As System.Windows.Forms.RadioButton
    Friend WithEvents dbg1Button As System.Windows.Forms.RadioButton
    Friend WithEvents dbg4Button As System.Windows.Forms.RadioButton
    Friend WithEvents dbg3Button As System.Windows.Forms.RadioButton
    Friend WithEvents dbg2Button As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
