''' <summary>
''' Starts the application: Main creates the Shared settings, worklist and audit-log objects, stops
''' at once if the audit library is absent, records the open event and runs the main form.
''' CheckTempPath checks the temp folder against the settings and shows an error box when it
''' clashes.
''' </summary>
Public Class Main
    Public Shared GLB_Settings As Settings
    Public Shared GLB_MWL As DCMTK_MWL
    Public Shared GLB_AuditLog As AuditLog

    'Check if Temp-path is valid (different from databases!)
    Public Shared Function CheckTempPath() As Boolean
        Dim i As Int32
        Dim sHelp As String

        ' Starts valid; any clash sets False, and the loop keeps running, so one message covers
        ' all matches.
        CheckTempPath = True

        ' The bounds are inclusive, so OcuDB needs MAX_DB_COUNT + 1 entries; paths are compared as
        ' plain strings, so "C:\Temp" and "C:\Temp\" count as different.
        For i = 0 To GLB_Settings.MAX_DB_COUNT
            If GLB_Settings.OcuDB(i).boolEnabled = True Then
                If GLB_Settings.sTempPath = GLB_Settings.OcuDB(i).sDatabasePath Then
                    CheckTempPath = False
                End If
            End If
        Next

        If GLB_Settings.sTempPath = PatientDataManagement.sExePath Then
            CheckTempPath = False
        End If

        If CheckTempPath = False Then
            sHelp = Language.T(2928, "Temporary-folder is invalid!")
            sHelp = sHelp & System.Environment.NewLine & System.Environment.NewLine
            ' The angle brackets make leading or trailing spaces in the path visible.
            sHelp = sHelp & ">" & GLB_Settings.sTempPath & "<" & System.Environment.NewLine

            sHelp = sHelp & System.Environment.NewLine
            sHelp = sHelp & Language.T(2929, "Be sure that this folder is set separated from the database folder(s).")

            MessageBox.Show(sHelp, Language.T(2928, "Temporary-folder is invalid!"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Function

    <STAThread()>
    Shared Sub Main()
        Application.SetCompatibleTextRenderingDefault(False)

        ' Globale Variablen einrichten
        GLB_Settings = New Settings
        GLB_MWL = New DCMTK_MWL
        GLB_AuditLog = New AuditLog
        PatientDataManagement.sVersion = Application.ProductVersion

        ' A missing library ends the process before any form is created.
        If Not GLB_AuditLog.LibraryPresent Then
            MessageBox.Show("Incomplete Installation!", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
            End
        End If

        If Not GLB_AuditLog.IsServiceConnected Then
            PatientDataManagement.LogWarningMessage("Could not connect to Auditlog-Service")
        End If

        ' Audit Log - PDM opened
        Dim Msg As String = Devices.OEM_VENDORNAME & "  -  Patient Data Management" & " Version " & PatientDataManagement.sVersion
        GLB_AuditLog.PDMopened(AuditLog.Status.STATUS_SUCCESS, Msg)

        ' Blocks until the main form closes; the Shared fields are set above, so they already
        ' exist when the form runs.
        Application.Run(New PatientDataManagement)

    End Sub

End Class
