<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutopilot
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
        Me.AutopilotDataGridView = New System.Windows.Forms.DataGridView()
        Me.ColumnFolder = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnTask = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColumnTaskUID = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        CType(Me.AutopilotDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AutopilotDataGridView
        '
        Me.AutopilotDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnFolder, Me.ColumnTask, Me.ColumnTaskUID})
        Me.AutopilotDataGridView.Location = New System.Drawing.Point(6, 6)
        Me.AutopilotDataGridView.Name = "AutopilotDataGridView"
        Me.AutopilotDataGridView.Size = New System.Drawing.Size(560, 220)
        Me.AutopilotDataGridView.TabIndex = 0
        '
        'ColumnFolder
        '
        Me.ColumnFolder.HeaderText = "Folder"
        Me.ColumnFolder.Name = "ColumnFolder"
        Me.ColumnFolder.Width = 180
        '
        'ColumnTask
        '
        Me.ColumnTask.HeaderText = "Task"
        Me.ColumnTask.Name = "ColumnTask"
        Me.ColumnTask.Width = 180
        '
        'ColumnTaskUID
        '
        Me.ColumnTaskUID.HeaderText = "Task UID"
        Me.ColumnTaskUID.Name = "ColumnTaskUID"
        Me.ColumnTaskUID.ReadOnly = True
        Me.ColumnTaskUID.Width = 150
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(6, 232)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSave.TabIndex = 1
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(87, 232)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'frmAutopilot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 261)
        Me.Controls.Add(Me.AutopilotDataGridView)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAutopilot"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Autopilot"
        CType(Me.AutopilotDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents AutopilotDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents ColumnFolder As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColumnTask As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColumnTaskUID As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
