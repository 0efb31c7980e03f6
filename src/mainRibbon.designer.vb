Imports System
Partial Class mainRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Requerido para la compatibilidad con los diseñadores de componentes de Windows Forms
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'El Diseñador de componentes requiere esta llamada.
        InitializeComponent()

    End Sub

    'Component reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    'NOTA: El Diseñador de componentes requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de componentes.
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabProcessMaker = Me.Factory.CreateRibbonTab
        Me.processMaker = Me.Factory.CreateRibbonGroup
        Me.buttonConfiguration = Me.Factory.CreateRibbonButton
        Me.tabProcessMaker.SuspendLayout()
        Me.processMaker.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabProcessMaker
        '
        Me.tabProcessMaker.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.tabProcessMaker.ControlId.OfficeId = "TabMail"
        Me.tabProcessMaker.Groups.Add(Me.processMaker)
        Me.tabProcessMaker.Label = "TabMail"
        Me.tabProcessMaker.Name = "tabProcessMaker"
        '
        'processMaker
        '
        Me.processMaker.Items.Add(Me.buttonConfiguration)
        Me.processMaker.Label = "ProcessMaker"
        Me.processMaker.Name = "processMaker"
        '
        'buttonConfiguration
        '
        Me.buttonConfiguration.Image = My.Resources.Resources.PM1
        Me.buttonConfiguration.Label = "Configuration"
        Me.buttonConfiguration.Name = "buttonConfiguration"
        Me.buttonConfiguration.ShowImage = True
        '
        'mainRibbon
        '
        Me.Name = "mainRibbon"
        Me.RibbonType = "Microsoft.Outlook.Explorer, Microsoft.Outlook.Mail.Compose, Microsoft.Outlook.Mail" & _
            ".Read, Microsoft.Outlook.Sharing.Compose"
        Me.Tabs.Add(Me.tabProcessMaker)
        Me.tabProcessMaker.ResumeLayout(False)
        Me.tabProcessMaker.PerformLayout()
        Me.processMaker.ResumeLayout(False)
        Me.processMaker.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabProcessMaker As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents processMaker As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents buttonConfiguration As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class

Partial Class ThisRibbonCollection

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend ReadOnly Property mainRibbon() As mainRibbon
        Get
            Return Me.GetRibbon(Of mainRibbon)()
        End Get
    End Property
End Class
