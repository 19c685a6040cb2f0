' Stand-in for the native helper DLL ocu32ext (short path names, window to front).
' A Module, so both ocu32ext.BringWindowToTop(Handle) and the unqualified
' BringWindowToTop(Handle) used in the program resolve to it.
Imports System.Windows.Forms

Public Module ocu32ext

    ' There are no 8.3 short names here, so the path is returned unchanged.
    Public Function ShortPathName(sLongPath As String) As String
        Return sLongPath
    End Function

    ' Brings the form (or control's form) with this window handle to the front.
    ' Returns False when no control of this process has that handle.
    Public Function BringWindowToTop(hWnd As IntPtr) As Boolean
        Dim ctl As Control = Control.FromHandle(hWnd)
        If ctl Is Nothing OrElse ctl.IsDisposed Then Return False
        Dim frm As Form = TryCast(ctl, Form)
        If frm Is Nothing Then frm = ctl.FindForm()
        If frm Is Nothing Then
            ctl.BringToFront()
            Return True
        End If
        If frm.IsDisposed Then Return False
        frm.BringToFront()
        If frm.Visible Then frm.Activate()
        Return True
    End Function

End Module
