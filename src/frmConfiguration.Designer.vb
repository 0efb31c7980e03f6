<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfiguration
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfiguration))
        Me.GroupBox = New System.Windows.Forms.GroupBox()
        Me.TextBoxSkin = New System.Windows.Forms.TextBox()
        Me.LabelSkin = New System.Windows.Forms.Label()
        Me.cbEnableCasesMenu = New System.Windows.Forms.CheckBox()
        Me.lblEnableCasesMenu = New System.Windows.Forms.Label()
        Me.cbLanguage = New System.Windows.Forms.ComboBox()
        Me.LabelLanguage = New System.Windows.Forms.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.TextBoxPassword = New System.Windows.Forms.TextBox()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.TextBoxUsername = New System.Windows.Forms.TextBox()
        Me.LabelUsername = New System.Windows.Forms.Label()
        Me.TextBoxEnvironment = New System.Windows.Forms.TextBox()
        Me.LabelEnvironment = New System.Windows.Forms.Label()
        Me.TextBoxServer = New System.Windows.Forms.TextBox()
        Me.LabelServer = New System.Windows.Forms.Label()
        Me.cbProtocol = New System.Windows.Forms.ComboBox()
        Me.LabelProtocol = New System.Windows.Forms.Label()
        Me.WBCache = New System.Windows.Forms.WebBrowser()
        Me.TimerControl = New System.Windows.Forms.Timer(Me.components)
        Me.TextBoxSerial = New System.Windows.Forms.TextBox()
        Me.LabelSerial = New System.Windows.Forms.Label()
        Me.GroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox
        '
        Me.GroupBox.Controls.Add(Me.TextBoxSkin)
        Me.GroupBox.Controls.Add(Me.LabelSkin)
        Me.GroupBox.Controls.Add(Me.cbEnableCasesMenu)
        Me.GroupBox.Controls.Add(Me.lblEnableCasesMenu)
        Me.GroupBox.Controls.Add(Me.cbLanguage)
        Me.GroupBox.Controls.Add(Me.LabelLanguage)
        Me.GroupBox.Controls.Add(Me.ButtonCancel)
        Me.GroupBox.Controls.Add(Me.ButtonSave)
        Me.GroupBox.Controls.Add(Me.TextBoxPassword)
        Me.GroupBox.Controls.Add(Me.LabelPassword)
        Me.GroupBox.Controls.Add(Me.TextBoxUsername)
        Me.GroupBox.Controls.Add(Me.LabelUsername)
        Me.GroupBox.Controls.Add(Me.TextBoxEnvironment)
        Me.GroupBox.Controls.Add(Me.LabelEnvironment)
        Me.GroupBox.Controls.Add(Me.TextBoxServer)
        Me.GroupBox.Controls.Add(Me.LabelServer)
        Me.GroupBox.Controls.Add(Me.cbProtocol)
        Me.GroupBox.Controls.Add(Me.LabelProtocol)
        Me.GroupBox.Location = New System.Drawing.Point(6, 3)
        Me.GroupBox.Name = "GroupBox"
        Me.GroupBox.Size = New System.Drawing.Size(325, 264)
        Me.GroupBox.TabIndex = 0
        Me.GroupBox.TabStop = False
        '
        'TextBoxSkin
        '
        Me.TextBoxSkin.Location = New System.Drawing.Point(125, 180)
        Me.TextBoxSkin.MaxLength = 50
        Me.TextBoxSkin.Name = "TextBoxSkin"
        Me.TextBoxSkin.Size = New System.Drawing.Size(150, 20)
        Me.TextBoxSkin.TabIndex = 13
        '
        'LabelSkin
        '
        Me.LabelSkin.AutoSize = True
        Me.LabelSkin.Location = New System.Drawing.Point(6, 180)
        Me.LabelSkin.Name = "LabelSkin"
        Me.LabelSkin.Size = New System.Drawing.Size(31, 13)
        Me.LabelSkin.TabIndex = 12
        Me.LabelSkin.Text = "Skin:"
        '
        'cbEnableCasesMenu
        '
        Me.cbEnableCasesMenu.AutoSize = True
        Me.cbEnableCasesMenu.Location = New System.Drawing.Point(125, 206)
        Me.cbEnableCasesMenu.Name = "cbEnableCasesMenu"
        Me.cbEnableCasesMenu.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbEnableCasesMenu.Size = New System.Drawing.Size(15, 14)
        Me.cbEnableCasesMenu.TabIndex = 15
        Me.cbEnableCasesMenu.UseVisualStyleBackColor = True
        '
        'lblEnableCasesMenu
        '
        Me.lblEnableCasesMenu.AutoSize = True
        Me.lblEnableCasesMenu.Location = New System.Drawing.Point(6, 207)
        Me.lblEnableCasesMenu.Name = "lblEnableCasesMenu"
        Me.lblEnableCasesMenu.Size = New System.Drawing.Size(105, 13)
        Me.lblEnableCasesMenu.TabIndex = 14
        Me.lblEnableCasesMenu.Text = "Enable Cases Menu:"
        '
        'cbLanguage
        '
        Me.cbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLanguage.FormattingEnabled = True
        Me.cbLanguage.Items.AddRange(New Object() {"English", "Espa?l"})
        Me.cbLanguage.Location = New System.Drawing.Point(125, 153)
        Me.cbLanguage.Name = "cbLanguage"
        Me.cbLanguage.Size = New System.Drawing.Size(121, 21)
        Me.cbLanguage.TabIndex = 11
        '
        'LabelLanguage
        '
        Me.LabelLanguage.AutoSize = True
        Me.LabelLanguage.Location = New System.Drawing.Point(6, 153)
        Me.LabelLanguage.Name = "LabelLanguage"
        Me.LabelLanguage.Size = New System.Drawing.Size(58, 13)
        Me.LabelLanguage.TabIndex = 10
        Me.LabelLanguage.Text = "Language:"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(125, 226)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 17
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(6, 226)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSave.TabIndex = 16
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Location = New System.Drawing.Point(125, 127)
        Me.TextBoxPassword.MaxLength = 50
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassword.Size = New System.Drawing.Size(150, 20)
        Me.TextBoxPassword.TabIndex = 9
        '
        'LabelPassword
        '
        Me.LabelPassword.AutoSize = True
        Me.LabelPassword.Location = New System.Drawing.Point(6, 127)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(56, 13)
        Me.LabelPassword.TabIndex = 8
        Me.LabelPassword.Text = "Password:"
        '
        'TextBoxUsername
        '
        Me.TextBoxUsername.Location = New System.Drawing.Point(125, 101)
        Me.TextBoxUsername.MaxLength = 50
        Me.TextBoxUsername.Name = "TextBoxUsername"
        Me.TextBoxUsername.Size = New System.Drawing.Size(150, 20)
        Me.TextBoxUsername.TabIndex = 7
        '
        'LabelUsername
        '
        Me.LabelUsername.AutoSize = True
        Me.LabelUsername.Location = New System.Drawing.Point(6, 101)
        Me.LabelUsername.Name = "LabelUsername"
        Me.LabelUsername.Size = New System.Drawing.Size(32, 13)
        Me.LabelUsername.TabIndex = 6
        Me.LabelUsername.Text = "User:"
        '
        'TextBoxEnvironment
        '
        Me.TextBoxEnvironment.Location = New System.Drawing.Point(125, 75)
        Me.TextBoxEnvironment.MaxLength = 50
        Me.TextBoxEnvironment.Name = "TextBoxEnvironment"
        Me.TextBoxEnvironment.Size = New System.Drawing.Size(150, 20)
        Me.TextBoxEnvironment.TabIndex = 5
        '
        'LabelEnvironment
        '
        Me.LabelEnvironment.AutoSize = True
        Me.LabelEnvironment.Location = New System.Drawing.Point(6, 75)
        Me.LabelEnvironment.Name = "LabelEnvironment"
        Me.LabelEnvironment.Size = New System.Drawing.Size(65, 13)
        Me.LabelEnvironment.TabIndex = 4
        Me.LabelEnvironment.Text = "Workspace:"
        '
        'TextBoxServer
        '
        Me.TextBoxServer.Location = New System.Drawing.Point(125, 49)
        Me.TextBoxServer.MaxLength = 100
        Me.TextBoxServer.Name = "TextBoxServer"
        Me.TextBoxServer.Size = New System.Drawing.Size(190, 20)
        Me.TextBoxServer.TabIndex = 3
        '
        'LabelServer
        '
        Me.LabelServer.AutoSize = True
        Me.LabelServer.Location = New System.Drawing.Point(6, 49)
        Me.LabelServer.Name = "LabelServer"
        Me.LabelServer.Size = New System.Drawing.Size(41, 13)
        Me.LabelServer.TabIndex = 2
        Me.LabelServer.Text = "Server:"
        '
        'cbProtocol
        '
        Me.cbProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProtocol.FormattingEnabled = True
        Me.cbProtocol.Items.AddRange(New Object() {"http", "https"})
        Me.cbProtocol.Location = New System.Drawing.Point(125, 22)
        Me.cbProtocol.Name = "cbProtocol"
        Me.cbProtocol.Size = New System.Drawing.Size(121, 21)
        Me.cbProtocol.TabIndex = 1
        '
        'LabelProtocol
        '
        Me.LabelProtocol.AutoSize = True
        Me.LabelProtocol.Location = New System.Drawing.Point(6, 22)
        Me.LabelProtocol.Name = "LabelProtocol"
        Me.LabelProtocol.Size = New System.Drawing.Size(49, 13)
        Me.LabelProtocol.TabIndex = 0
        Me.LabelProtocol.Text = "Protocol:"
        '
        'WBCache
        '
        Me.WBCache.IsWebBrowserContextMenuEnabled = False
        Me.WBCache.Location = New System.Drawing.Point(339, 230)
        Me.WBCache.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WBCache.Name = "WBCache"
        Me.WBCache.ScrollBarsEnabled = False
        Me.WBCache.Size = New System.Drawing.Size(20, 20)
        Me.WBCache.TabIndex = 11
        Me.WBCache.TabStop = False
        '
        'TimerControl
        '
        Me.TimerControl.Enabled = True
        Me.TimerControl.Interval = 60000
        '
        'TextBoxSerial
        '
        Me.TextBoxSerial.Enabled = False
        Me.TextBoxSerial.Location = New System.Drawing.Point(131, 206)
        Me.TextBoxSerial.MaxLength = 200
        Me.TextBoxSerial.Multiline = True
        Me.TextBoxSerial.Name = "TextBoxSerial"
        Me.TextBoxSerial.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxSerial.Size = New System.Drawing.Size(190, 80)
        Me.TextBoxSerial.TabIndex = 13
        Me.TextBoxSerial.Visible = False
        '
        'LabelSerial
        '
        Me.LabelSerial.AutoSize = True
        Me.LabelSerial.Location = New System.Drawing.Point(12, 183)
        Me.LabelSerial.Name = "LabelSerial"
        Me.LabelSerial.Size = New System.Drawing.Size(64, 13)
        Me.LabelSerial.TabIndex = 14
        Me.LabelSerial.Text = "Serial Code:"
        Me.LabelSerial.Visible = False
        '
        'frmConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.ClientSize = New System.Drawing.Size(337, 271)
        Me.Controls.Add(Me.GroupBox)
        Me.Controls.Add(Me.LabelSerial)
        Me.Controls.Add(Me.TextBoxSerial)
        Me.Controls.Add(Me.WBCache)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfiguration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration"
        Me.GroupBox.ResumeLayout(False)
        Me.GroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents cbProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents LabelProtocol As System.Windows.Forms.Label
    Friend WithEvents LabelServer As System.Windows.Forms.Label
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents TextBoxPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents TextBoxUsername As System.Windows.Forms.TextBox
    Friend WithEvents LabelUsername As System.Windows.Forms.Label
    Friend WithEvents TextBoxEnvironment As System.Windows.Forms.TextBox
    Friend WithEvents LabelEnvironment As System.Windows.Forms.Label
    Friend WithEvents TextBoxServer As System.Windows.Forms.TextBox
    Friend WithEvents cbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents LabelLanguage As System.Windows.Forms.Label
    Friend WithEvents TimerControl As System.Windows.Forms.Timer
    Friend WithEvents TextBoxSerial As System.Windows.Forms.TextBox
    Friend WithEvents LabelSerial As System.Windows.Forms.Label
    Friend WithEvents WBCache As System.Windows.Forms.WebBrowser
    Friend WithEvents cbEnableCasesMenu As System.Windows.Forms.CheckBox
    Friend WithEvents lblEnableCasesMenu As System.Windows.Forms.Label
    Friend WithEvents TextBoxSkin As System.Windows.Forms.TextBox
    Friend WithEvents LabelSkin As System.Windows.Forms.Label
End Class
