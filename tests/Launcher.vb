Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Starts the program as its users do, from a program folder holding its exe and this one
''' (ProgramRun copies both there): Main runs with the given arguments, and once the main
''' window is up and idle the named scenario (Scenarios) runs in it and closes it.
''' Arguments: scenario name, then the program's own arguments. Exit code 0 when all went well.
''' </summary>
Public Module Launcher

    Private m_sScenario As String
    Private m_sError As String = ""
    Private m_boolDone As Boolean

    Public Function Main(args() As String) As Integer
        m_sScenario = args(0)
        Dim program As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PatientDataManagement.exe"))
        AddHandler Application.Idle, AddressOf OnIdle
        Try
            program.EntryPoint.Invoke(Nothing, Nothing)
        Catch ex As Exception
            m_sError &= ex.ToString
        End Try
        Console.Error.Write(m_sError)
        Return If(m_sError = "", 0, 1)
    End Function

    Private Sub OnIdle(sender As Object, e As EventArgs)
        If m_boolDone Then Exit Sub
        Dim main As Form = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is Global.PatientDataManagement.PatientDataManagement AndAlso f.Visible Then main = f
        Next
        If main Is Nothing Then Exit Sub
        m_boolDone = True
        Try
            GetType(Scenarios).GetMethod(m_sScenario).Invoke(Nothing, {main})
        Catch ex As TargetInvocationException
            m_sError &= ex.InnerException.ToString
        End Try
        main.Close()
    End Sub

End Module
