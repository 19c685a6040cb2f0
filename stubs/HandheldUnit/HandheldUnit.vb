' Stand-in for the serial hand-held control unit that the Import dialog reads ("Control unit" on
' a serial port). It sits on one end of a pseudo-terminal pair (socat, README.md) and sends the
' records of a text file the way the unit does: a sync byte (165) answered by 90, then command 2
' ("all data") with the patient count, then for each patient a sync, command 1 with its record
' count and its 128-byte records, every byte echoed back by the PC.
' Records file: P;<number>;<last name>;<first name>;<yyyy-MM-dd>, then that patient's
' E;<yyyy-MM-dd HH:mm:ss>;<eye 0/1>.
' It also takes the Export dialog's "Control unit" as the unit does: after the sync it sends
' command 3 ("send patients") and 128, then echoes every byte the PC sends: the patient count, and
' per patient its count of 256-byte units, its 128-byte record and the second half of each unit
' (the unit's own examination record, as the import leaves it); each patient and examination is
' added to the records file.
' Usage: HandheldUnit.exe <pty> <records file> <trigger file>. Each time the trigger file appears
' (the transfer key on the unit) it is deleted and one transfer runs: to the PC, or from the PC
' when the file holds "receive".
Imports System.Globalization
Imports System.IO

Module HandheldUnit

    ' Mono's FileStream on a pseudo-terminal sends a byte it has just read out again with the next
    ' write, so reading and writing go through streams of their own.
    Private s_in As FileStream
    Private s_out As FileStream

    Function Main(args() As String) As Integer
        s_in = New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        s_out = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
        Do
            If File.Exists(args(2)) Then
                Dim boolReceive As Boolean = File.ReadAllText(args(2)).Trim() = "receive"
                File.Delete(args(2))
                ' The PC opens its port when the user starts the import or export; give it that moment.
                Threading.Thread.Sleep(1000)
                If boolReceive Then
                    Receive(args(1))
                Else
                    Transfer(File.ReadAllLines(args(1)))
                End If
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

    ' The patients the PC sends, added to the records file with the numbers that follow its last.
    Private Sub Receive(sRecords As String)
        Dim lines As New List(Of String)(File.ReadAllLines(sRecords))
        Dim iNumber As Integer = lines.Where(Function(l) l.StartsWith("P;")).Select(Function(l) CInt(l.Split(";"c)(1))).DefaultIfEmpty(0).Max()
        Sync()
        Command(3, 0)
        s_out.WriteByte(128)
        s_out.Flush()
        Dim iPatients As Integer = ReceiveWord()
        For iPatient = 1 To iPatients
            Dim iUnits As Integer = ReceiveWord()
            Dim rec() As Byte = ReceiveRecord()
            Dim Name = Function(iAt As Integer) Text.Encoding.ASCII.GetString(rec, iAt, 30).TrimEnd(ChrW(0), " "c)
            iNumber += 1
            lines.Add(String.Join(";", "P", iNumber, Name(10), Name(40), New Date(rec(72) * 256 + rec(73), rec(71), rec(70)).ToString("yyyy-MM-dd")))
            For iUnit = 1 To iUnits
                rec = ReceiveRecord()
                Dim d As New Date(rec(24) + rec(25) * 256, rec(23), rec(22), rec(40), rec(41), rec(42))
                lines.Add(String.Join(";", "E", d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), rec(8)))
            Next
        Next
        File.WriteAllLines(sRecords, lines)
    End Sub

    ' 165 until the PC answers 90.
    Private Sub Sync()
        Do
            s_out.WriteByte(165)
            s_out.Flush()
        Loop Until s_in.ReadByte() = 90
    End Sub

    ' One byte from the PC, echoed.
    Private Function ReceiveByte() As Byte
        Dim b As Byte = CByte(s_in.ReadByte())
        s_out.WriteByte(b)
        s_out.Flush()
        Return b
    End Function

    ' A count, high byte first.
    Private Function ReceiveWord() As Integer
        Return ReceiveByte() * 256 + ReceiveByte()
    End Function

    Private Function ReceiveRecord() As Byte()
        Dim rec(127) As Byte
        For i = 0 To 127
            rec(i) = ReceiveByte()
        Next
        Return rec
    End Function

    ' Command, its inverse, the count high and low byte.
    Private Sub Command(bCommand As Byte, iCount As Integer)
        Send(bCommand)
        Send(CByte(255 - bCommand))
        Send(CByte(iCount \ 256))
        Send(CByte(iCount Mod 256))
    End Sub

    ' One byte, then its echo from the PC.
    Private Sub Send(b As Byte)
        s_out.WriteByte(b)
        s_out.Flush()
        If s_in.ReadByte() <> b Then Throw New IOException("no echo of " & b)
    End Sub

End Module
