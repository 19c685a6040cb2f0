Imports System.Windows.Forms

''' <summary>What a user does in the main window; each runs inside the program (Launcher).</summary>
Public Class Scenarios

    Public Shared Sub Nothing_(main As Form)
    End Sub

End Class
