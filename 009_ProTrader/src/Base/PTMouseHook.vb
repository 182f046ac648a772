Namespace Base

    ''' <summary>
    ''' Tells whether a mouse button is down, wherever the pointer is (title bar and borders
    ''' included), from the mouse state that Windows Forms keeps; it hooks nothing, so Dispose
    ''' has nothing to release.
    ''' </summary>
    Public Class PTMouseHook
        Implements IDisposable

        Public ReadOnly Property mouseDown As Boolean
            Get
                Return Control.MouseButtons <> MouseButtons.None
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
