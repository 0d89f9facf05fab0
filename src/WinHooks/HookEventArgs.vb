' Carries a hook callback's code and its wParam and lParam values.
Namespace WinHooks

    Public Class HookEventArgs

        Inherits EventArgs

        Public HookCode As Integer
        Public wParam As IntPtr
        Public lParam As IntPtr

    End Class

End Namespace
