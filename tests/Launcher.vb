Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Starts the program as its users do, from a program folder holding its exe and this one
''' (ProgramRun copies both there): Main runs with the given arguments, and once the main
''' window is up and idle the named scenario (Scenarios) runs in it and closes it.
''' The scenario's name comes in the environment variable PDM_SCENARIO, so that the command line
''' holds only the program's own arguments (the program reads Environment.CommandLine).
''' Exit code 0 when all went well; a scenario other than Nothing_ fails when the window never came up.
''' Message boxes are answered with their first button and their text is kept in messages.txt;
''' other dialogs go to OnDialog, which a scenario sets.
''' </summary>
Public Module Launcher

    Public OnDialog As Action(Of Form)
    Private m_sScenario As String
    Private m_sError As String = ""
    Private m_boolDone As Boolean
    Private ReadOnly m_seen As New HashSet(Of Form)

    Public Function Main(args() As String) As Integer
        m_sScenario = Environment.GetEnvironmentVariable("PDM_SCENARIO")
        Dim program As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PatientDataManagement.exe"))
        AddHandler Application.Idle, AddressOf OnIdle
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, AddressOf AnswerDialogs
        answer.Start()
        ' A Sub named <scenario>_Before runs before the program starts, to answer the dialogs its
        ' start shows before the main window (OnDialog).
        Dim before As MethodInfo = GetType(Scenarios).GetMethod(m_sScenario & "_Before")
        If before IsNot Nothing Then before.Invoke(Nothing, Nothing)
        Try
            program.EntryPoint.Invoke(Nothing, Nothing)
        Catch ex As Exception
            m_sError &= ex.ToString
        End Try
        If Not m_boolDone AndAlso m_sScenario <> "Nothing_" Then m_sError &= "the main window never came up"
        Console.Error.Write(m_sError)
        Return If(m_sError = "", 0, 1)
    End Function

    Private Sub OnIdle(sender As Object, e As EventArgs)
        If m_boolDone Then Exit Sub
        Dim main As Form = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is Global.PatientDataManagement.PatientDataManagement AndAlso f.Visible AndAlso f.Enabled Then main = f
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

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Not f.Modal OrElse m_seen.Contains(f) Then Continue For
            m_seen.Add(f)
            ' A dialog shown again (MoveExam's default instance, one merge dialog for all pairs)
            ' is answered again.
            AddHandler f.VisibleChanged, Sub() If Not f.Visible Then m_seen.Remove(f)
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                File.AppendAllText("messages.txt", CStr(text.GetValue(f)) & Environment.NewLine)
                f.Controls.OfType(Of Button)().OrderBy(Function(b) b.Left).First().PerformClick()
            ElseIf OnDialog IsNot Nothing Then
                OnDialog(f)
            End If
        Next
    End Sub

End Module
