' Stand-in for the serial hand-held control unit that the Import dialog reads ("Control unit" on
' a serial port). It sits on one end of a pseudo-terminal pair (socat, README.md) and sends the
' records of a text file the way the unit does: a sync byte (165) answered by 90, then command 2
' ("all data") with the patient count, then for each patient a sync, command 1 with its record
' count and its 128-byte records, every byte echoed back by the PC.
' Records file: P;<number>;<last name>;<first name>;<yyyy-MM-dd>, then that patient's
' E;<yyyy-MM-dd HH:mm:ss>;<eye 0/1>.
' Usage: HandheldUnit.exe <pty> <records file> <trigger file>. Each time the trigger file appears
' (the transfer key on the unit) it is deleted and one transfer runs.
Imports System.Globalization
Imports System.IO

Module HandheldUnit

    Private s_port As FileStream

    Function Main(args() As String) As Integer
        s_port = New FileStream(args(0), FileMode.Open, FileAccess.ReadWrite)
        Do
            If File.Exists(args(2)) Then
                File.Delete(args(2))
                ' The PC opens its port when the user starts the import; give it that moment.
                Threading.Thread.Sleep(1000)
                Transfer(File.ReadAllLines(args(1)))
            End If
            Threading.Thread.Sleep(100)
        Loop
    End Function

    Private Sub Transfer(lines() As String)
        Dim patients As New List(Of List(Of Byte()))
        For Each sLine In lines
            Dim f() As String = sLine.Split(";"c)
            If f(0) = "P" Then patients.Add(New List(Of Byte()) From {PatientRecord(f)})
            If f(0) = "E" Then patients(patients.Count - 1).Add(ExamRecord(f))
        Next
        Sync()
        Command(2, patients.Count)
        For Each records In patients
            Sync()
            Command(1, records.Count)
            For Each rec In records
                For Each b In rec
                    Send(b)
                Next
            Next
        Next
    End Sub

    ' Patient record: bit 7 of byte 0 set, record number in bytes 0-1, last name at 10, first
    ' name at 40 (30 bytes each), birth day, month and year (high byte first) at 70-73.
    Private Function PatientRecord(f() As String) As Byte()
        Dim rec(127) As Byte
        Dim d As Date = Date.ParseExact(f(4), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        rec(0) = CByte(&H80 Or (CInt(f(1)) \ 256)) : rec(1) = CByte(CInt(f(1)) Mod 256)
        Text.Encoding.ASCII.GetBytes(f(2), 0, Math.Min(30, f(2).Length), rec, 10)
        Text.Encoding.ASCII.GetBytes(f(3), 0, Math.Min(30, f(3).Length), rec, 40)
        rec(70) = CByte(d.Day) : rec(71) = CByte(d.Month) : rec(72) = CByte(d.Year \ 256) : rec(73) = CByte(d.Year Mod 256)
        Return rec
    End Function

    ' Examination record of the unit: one page (byte 4), eye at 8, day and month at 22-23, year
    ' at 24-25 (low byte first), the result at 40-42.
    Private Function ExamRecord(f() As String) As Byte()
        Dim rec(127) As Byte
        Dim d As Date = Date.ParseExact(f(1), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        rec(4) = 1 : rec(8) = CByte(f(2))
        rec(22) = CByte(d.Day) : rec(23) = CByte(d.Month) : rec(24) = CByte(d.Year Mod 256) : rec(25) = CByte(d.Year \ 256)
        rec(40) = CByte(d.Hour) : rec(41) = CByte(d.Minute) : rec(42) = CByte(d.Second)
        Return rec
    End Function

    ' 165 until the PC answers 90.
    Private Sub Sync()
        Do
            s_port.WriteByte(165)
            s_port.Flush()
        Loop Until s_port.ReadByte() = 90
    End Sub

    ' Command, its inverse, the count high and low byte.
    Private Sub Command(bCommand As Byte, iCount As Integer)
        Send(bCommand)
        Send(CByte(255 - bCommand))
        Send(CByte(iCount \ 256))
        Send(CByte(iCount Mod 256))
    End Sub

    ' One byte, then its echo from the PC.
    Private Sub Send(b As Byte)
        s_port.WriteByte(b)
        s_port.Flush()
        If s_port.ReadByte() <> b Then Throw New IOException("no echo of " & b)
    End Sub

End Module
