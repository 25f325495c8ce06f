''' <summary>
''' Sets a cursor on every open form; disposing it puts the default cursor back on them.
''' </summary>
Public Class WaitCursor
    Implements IDisposable

    Public Sub SetCursorAllForms(ByVal NewCursor As Cursor)
        For Each OpenForm As Form In Application.OpenForms
            OpenForm.Cursor = NewCursor
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetCursorAllForms(Cursors.Default)
    End Sub
End Class
