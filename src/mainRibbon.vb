Imports Microsoft.Office.Tools.Ribbon

Public Class mainRibbon

    Private Sub mainRibbon_Load(sender As Object, e As RibbonUIEventArgs) Handles MyBase.Load

    End Sub

    Private Sub buttonConfiguration_Click(sender As Object, e As RibbonControlEventArgs) Handles buttonConfiguration.Click
        ' The click only delegates to ShowConfigurationForm; the ribbon itself holds no state.
        ShowConfigurationForm()
    End Sub
End Class
