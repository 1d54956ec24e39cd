''' <summary>
''' Runs an action with True on Enter and with False when the returned frame is disposed, so
''' "Using frame.Enter" brackets a block. Nested frames call the action only for the outermost.
''' </summary>
Public Class ActionFrame

    Private ReadOnly v_action As Action(Of Boolean)
    Private v_depth As Integer = 0

    Public Sub New(action As Action(Of Boolean))
        v_action = action
    End Sub

    Public Function Enter() As IDisposable
        v_depth += 1
        If v_depth = 1 Then v_action(True)
        Return New Frame(Me)
    End Function

    Private Sub Leave()
        v_depth -= 1
        If v_depth = 0 Then v_action(False)
    End Sub

    Private Class Frame : Implements IDisposable
        Private v_owner As ActionFrame
        Public Sub New(owner As ActionFrame)
            v_owner = owner
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If v_owner IsNot Nothing Then v_owner.Leave()
            v_owner = Nothing
        End Sub
    End Class

End Class
