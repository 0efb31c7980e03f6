Partial Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Friend Application As Microsoft.Office.Interop.Outlook.Application

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider)
        Globals.Factory = factory
    End Sub

    Public Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Outlook.Application)()
        Globals.ThisAddIn = Me
    End Sub
End Class

Partial Friend NotInheritable Class Globals
    Private Shared _ThisAddIn As ThisAddIn
End Class
