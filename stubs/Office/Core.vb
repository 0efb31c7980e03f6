' Stand-in for Office's command bars (Microsoft.Office.Core): the host's menus, held in memory.
' The host raises a button's Click through Execute when the user presses it.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    ' A stand-in collection: For Each runs over a copy of it (a folder's Items walk themselves, as in Outlook).
    Public Class SnapshotCollection(Of T)
        Implements IEnumerable

        Friend ReadOnly list As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBars
        Inherits SnapshotCollection(Of CommandBar)

        Public Function Add(ByVal Name As String) As CommandBar
            Dim bar As New CommandBar With {.Name = Name}
            list.Add(bar)
            Return bar
        End Function
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property Controls As New CommandBarControls()
    End Class

    Public Class CommandBarControls
        Inherits SnapshotCollection(Of CommandBarControl)

        Public Function Add(ByVal Type As MsoControlType) As CommandBarControl
            Dim control As New CommandBarButton()
            list.Add(control)
            Return control
        End Function
    End Class

    Public Class CommandBarControl
        Public Property Caption As String = ""
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Public Sub Execute()
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class

End Namespace
