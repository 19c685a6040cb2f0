Public Class DBSQL
    ''' <summary>
    ''' Turns user search text into LIKE patterns: * becomes %, ? becomes _, and a ' becomes the %
    ''' wildcard, so O'Neil matches O%Neil.
    ''' </summary>
    Public Shared Function MakeSQLsuitable(ByVal sTxt As String) As String
        Dim ret As String = sTxt
        ret = ret.Replace("'", "%") 'Replace ' with % (SQL does not accept '-sign in statements)
        ret = ret.Replace("""", "") 'Delete "-sign
        ret = ret.Replace("*", "%")
        ret = ret.Replace("?", "_")

        Return ret
    End Function


    'Convert Date to SQL-Format (closed all else .NET open in Nederland, because different format ...)!!!
    Public Shared Function Date2SQL(ByVal dDate As Date, ByVal msaccess As Boolean) As String
        Dim ret As String

        If msaccess = True Then
            ret = "#"

            ret = ret & Format(dDate.Month, "") & "/"
            ret = ret & Format(dDate.Day, "") & "/"
            ret = ret & Format(dDate.Year, "")

            ret = ret & " " & Format(dDate.Hour, "") & ":"
            ret = ret & Format(dDate.Minute, "") & ":"
            ret = ret & Format(dDate.Second, "")

            ret = ret & "#"
        Else
            ' Without msaccess the order is year-month-day, e.g. CONVERT(DATETIME, 'yyyy-3-5
            ' 14:7:9', 102); Hour is 0 to 23.
            ret = "CONVERT(DATETIME, '"

            ret = ret & Format(dDate.Year, "") & "-"
            ret = ret & Format(dDate.Month, "") & "-"
            ret = ret & Format(dDate.Day, "") & " "


            ret = ret & Format(dDate.Hour, "") & ":"
            ret = ret & Format(dDate.Minute, "") & ":"
            ret = ret & Format(dDate.Second, "")

            ret = ret & "', 102)"
        End If

        Return ret
    End Function

End Class

Public Class GDTsatz

    Public iSatzart As Int32
    Public iVersionGDT As Int32
    Public sPatID As String
    Public sNachname As String
    Public sVorname As String
    Public iCodePage As Int32
    Public dDOB As DateTime
    Public sComment1 As String
    Public sComment2 As String
    Public sComment3 As String
    Public sComment4 As String
    Public sComment5 As String
    Public bGeschlecht As Byte
    Public dateExamPointer As Date
    Public bDeviceToStart As Byte

    Public Sub New()
        iSatzart = 0
        iVersionGDT = 0
        sPatID = ""
        sNachname = ""
        sVorname = ""
        ' The default birth date is the current moment, time of day included.
        dDOB = DateTime.Now
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        sComment4 = ""
        sComment5 = ""
        bGeschlecht = 0
        ' Assigning Nothing to a Date gives Date.MinValue, which stands for no exam pointer.
        dateExamPointer = Nothing
        bDeviceToStart = 0

        iSatzart = 0
        iVersionGDT = 0
        sPatID = ""
        sNachname = ""
        sVorname = ""
        iCodePage = 1252 'ANSI-Codepage
        dDOB = DateTime.Now
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        sComment4 = ""
        sComment5 = ""
        bGeschlecht = 0
        dateExamPointer = Nothing
        bDeviceToStart = 0

    End Sub
End Class

#Region "COMMAND-LINE"


Public Class CmdLine
    Public sRaw As String
    Public sArg(10) As String
    Public iArgCount As Int32

    'Evaluation of command-line
    'Can handle arguments separated with quotes!
    Public Sub EvalRaw()
        Dim iQuoteFound As Byte
        Dim sHelp As String
        Dim i As Int32
        Dim sChar As String

        sHelp = sRaw

        ' The program name is skipped first: a quoted name ends at its closing quote, an unquoted
        ' one at the first space, and +1 steps past that character.
        If Mid(sHelp, 1, 1) = """" Then
            'The first sign in the string is a "
            '=> search for the adjoining "
            i = InStr(2, sHelp, """", CompareMethod.Binary)
            i += 1
        Else
            'The first sign in the string is NOT a "
            '=> search for the first " " (space)
            i = InStr(2, sHelp, " ", CompareMethod.Binary)
            If i = 0 Then i = Len(sHelp)
            i += 1
        End If
        sHelp = Mid(sHelp, i)
        'First argument is removed
        'Now remove " " between the arguments.

        sHelp = sHelp.TrimStart(" "c)

        ' sArg(0) is never filled; arguments after the program name start at sArg(1), e.g. x.exe
        ' -a "b c" gives sArg(1) = "-a", sArg(2) = "b c", iArgCount = 2.
        iArgCount = 1 'First argument is ocustart.exe
        'Start parsing at the 2nd command-line-argument
        iQuoteFound = 0

        ' Inside quotes spaces are kept, so "b c" stays one argument; outside quotes each space
        ' starts a new argument, and two spaces in a row leave an empty one.
        For i = 1 To Len(sHelp)
            sChar = Mid(sHelp, i, 1)
            If iQuoteFound = 1 Then
                'The last sing was the first quote
                'All chars in this string that are < > "
                If sChar = """" Then
                    iQuoteFound = 0
                Else
                    ' Appending to an unset entry works because VB treats Nothing as "" in string
                    ' concatenation.
                    sArg(iArgCount) = sArg(iArgCount) & sChar
                End If
            Else
                'The last sign was not the first quote
                'Search for " " or "
                If sChar = " " Then
                    'Command-Line-Separation
                    iArgCount += 1 'Count up for the next argument
                    ' sArg(10) has slots 0 to 10, but the loop stops when the count reaches 10, so
                    ' only sArg(1) to sArg(9) are filled and the remaining text is dropped.
                    If iArgCount = 10 Then
                        'Maxumum number of arguments reached
                        Exit For
                    End If
                ElseIf sChar = """" Then
                    'First quote found
                    iQuoteFound = 1
                Else
                    'Normal sign, just add
                    sArg(iArgCount) = sArg(iArgCount) & sChar
                End If
            End If
        Next

    End Sub

End Class
#End Region
