' Stand-in for My.Computer.Keyboard.ScrollLock, built in off Windows only (src/Pollen.vbproj).
' Mono's Visual Basic runtime answers that property with a fixed False, so this one answers
' whether Scroll Lock has been toggled on, counted from the Scroll Lock presses that reach the
' program, from its start on.
Namespace My

    Partial Friend Class MyApplication
        Private Sub CountScrollLock(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            Call ScrollLockKeyboard.Counting()
        End Sub
    End Class

    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Keyboard() As ScrollLockKeyboard
            Get
                Return ScrollLockKeyboard.Counting()
            End Get
        End Property
    End Class

    Friend Class ScrollLockKeyboard
        Implements IMessageFilter

        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_KEYUP As Integer = &H101
        Private Shared Current As ScrollLockKeyboard
        Private _ScrollLock As Boolean
        Private Held As Boolean

        ''' <summary>
        ''' The one keyboard, which counts the presses from its first call on.
        ''' </summary>
        Public Shared Function Counting() As ScrollLockKeyboard
            If Current Is Nothing Then
                Current = New ScrollLockKeyboard
                System.Windows.Forms.Application.AddMessageFilter(Current)
            End If
            Return Current
        End Function

        Public ReadOnly Property ScrollLock() As Boolean
            Get
                Return _ScrollLock
            End Get
        End Property

        Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If (m.Msg = WM_KEYDOWN OrElse m.Msg = WM_KEYUP) AndAlso m.WParam.ToInt64 = Keys.Scroll Then
                ' A held key repeats its key-down with no key-up between: that is one press.
                If m.Msg = WM_KEYDOWN AndAlso Not Held Then _ScrollLock = Not _ScrollLock
                Held = (m.Msg = WM_KEYDOWN)
            End If
            Return False
        End Function
    End Class

End Namespace
