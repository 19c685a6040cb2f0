''' <summary>One configured database (Settings.OcuDB).</summary>
Public Structure DB
    Public boolEnabled As Boolean
    Public sDatabaseName As String
    Public sDatabasePath As String
    Public sDatabasePathOld As String
    Public sDataBaseFile As String
    Public sConnectionString As String
    Public sMainDataPath As String
    Public sMainBitmapPath As String
    Public sMainBitmapPathShort As String
    Public bShowExamDataFromFile As Boolean
End Structure

''' <summary>Visibility and width of one grid column.</summary>
Public Structure TableItem
    Public boolVisible As Boolean
    Public iWidth As Integer
End Structure

''' <summary>A patient file and whether it was found in the database.</summary>
Public Structure FileStatus
    Public sFileName As String
    Public boolSyncOK As Boolean
End Structure

Public Class Mail
    Public Enum Format As Byte
        None = 0
        MAPI = 1
        SMTP = 2
    End Enum
End Class
