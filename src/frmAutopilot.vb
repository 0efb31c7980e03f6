''' <summary>
''' Lets the user pair each grid row's key (cell 0) with an autopilot task chosen by title (cell 1).
''' Save rebuilds General.autopilotData by looking each title up in General.autopilotTasks and
''' storing "key|taskKey" under the row's key. Closing, saving and cancelling all only hide the
''' form, and when a user is signed in they restart the configuration window's timer.
''' </summary>
Public Class frmAutopilot

    Private Sub frmAutopilot_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = True
        HideWindow()
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        General.autopilotData.Clear()
        For Each row As DataGridViewRow In AutopilotDataGridView.Rows
            For Each taskItem As DictionaryEntry In General.autopilotTasks
                If row.Cells(0).Value IsNot Nothing And taskItem.Value = row.Cells(1).Value Then
                    General.autopilotData(row.Cells(0).Value) = row.Cells(0).Value & "|" & taskItem.Key
                End If
            Next
        Next
        HideWindow()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        HideWindow()
    End Sub

    Private Sub HideWindow()
        If General.userUID <> "" Then General.configurationWindow.TimerControl.Enabled = True
        Me.Hide()
    End Sub

End Class
