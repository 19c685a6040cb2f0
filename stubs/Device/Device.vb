' Stand-in for an examination device's program (the device software these machines lack).
' The program starts it as it starts a device program: the arguments are
' ": <program folder> <data folder> <bitmap folder> <program folder> <flag> <examination> ...",
' with or without quotes, or, when they were too long, the same text in arglist.txt in its
' working folder. Like a device, it adds one new examination for its device number, dated now,
' to temp_pat.dat in the data folder (the first argument naming a folder that holds one), in the
' record layout TempPat.GetExaminationInfo reads (device 24 with its picture), writes its
' arguments to args.txt there (one a line), and exits. Its device number is the argument
' DEVICE=n (a device's CommandlineParameter in go.xml), else the first number on the second line
' of GO_CALL.NFO (the enabled devices).
' Exit code 0 when the examination was added, 1 when there was no temp_pat.dat.
Imports System
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions

Module Device

    Function Main(args() As String) As Integer
        If args.Length = 0 AndAlso File.Exists("arglist.txt") Then
            args = Regex.Matches(File.ReadAllText("arglist.txt"), """[^""]*""|\S+").Cast(Of Match)().Select(Function(m) m.Value.Trim(""""c)).ToArray()
        End If
        ' The data folder: the first argument that names a folder holding temp_pat.dat.
        Dim sData As String = args.Select(Function(a) a.Replace("\"c, Path.DirectorySeparatorChar)).
            FirstOrDefault(Function(a) File.Exists(Path.Combine(a, "temp_pat.dat")))
        If sData Is Nothing Then Return 1
        Dim sTempPat As String = Path.Combine(sData, "temp_pat.dat")
        File.WriteAllLines(Path.Combine(sData, "args.txt"), args)

        Dim iDevice As Integer = 0
        Dim sNumber As String = args.FirstOrDefault(Function(a) a.StartsWith("DEVICE=", StringComparison.OrdinalIgnoreCase))
        If sNumber IsNot Nothing Then
            iDevice = CInt(sNumber.Substring(7))
        ElseIf File.Exists(Path.Combine(sData, "GO_CALL.NFO")) Then
            iDevice = CInt(File.ReadAllLines(Path.Combine(sData, "GO_CALL.NFO"))(1).Split(" "c)(0))
        End If

        ' One 256-byte page: 6 page count, 9 device, 10 eye (2 = right),
        ' 11..14 day, month, year, century, 28..30 hour, minute, second.
        Dim dNow As DateTime = DateTime.Now
        Dim record(255) As Byte
        record(6) = 1
        record(9) = CByte(iDevice)
        record(10) = 2
        record(11) = CByte(dNow.Day)
        record(12) = CByte(dNow.Month)
        record(13) = CByte(dNow.Year Mod 100)
        record(14) = CByte(dNow.Year \ 100)
        record(28) = CByte(dNow.Hour)
        record(29) = CByte(dNow.Minute)
        record(30) = CByte(dNow.Second)
        ' Device 24 also saves a picture, as devices with pictures do: <hhmmss>00.BMP in the bitmap
        ' folder (the third argument), its name at 62..73 of the record, format byte 89 = 2.
        If iDevice = 24 Then
            Dim sPicture As String = dNow.ToString("HHmmss") & "00.BMP"
            File.WriteAllBytes(Path.Combine(args(2).Replace("\"c, Path.DirectorySeparatorChar), sPicture), New Byte(63) {})
            Text.Encoding.ASCII.GetBytes(sPicture).CopyTo(record, 62)
            record(89) = 2
        End If
        Using fs As New FileStream(sTempPat, FileMode.Append, FileAccess.Write)
            fs.Write(record, 0, record.Length)
        End Using
        Return 0
    End Function

End Module
