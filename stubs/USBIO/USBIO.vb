' Stand-in for the USBIO driver of the USB control unit (the hand-held device).
' The program talks to the unit through two unmanaged buffers (pWriteBuffer,
' pReadBuffer) and Write(n) / Read(n, iRet). The unit is emulated: it holds the
' patient and examination records of the text file that the environment variable
' PDM_USBUNIT names (README.md), and adds the patients and examinations sent to it.
' Without that file no unit is found, PingOK is False, Write sends nothing and Read
' returns False with 0 bytes.
' Records file, one line each:  P;<number>;<last name>;<first name>;<yyyy-MM-dd>
' followed by that patient's  E;<yyyy-MM-dd HH:mm:ss>;<eye 0/1>;<type bits>
Imports System.Runtime.InteropServices

Public Class USBIO
    Implements IDisposable

    ' The largest write is an image block of 2248 bytes (Export.vb); the largest
    ' read is 256 bytes. Both buffers get the same generous size.
    Public Const BUFFER_SIZE As Integer = 4096

    Public ReadOnly pWriteBuffer As IntPtr
    Public ReadOnly pReadBuffer As IntPtr

    ' Device type the caller expects (3 or 24; 0 = none configured).
    Public iDeviceID As Integer

    ' Handle of the opened unit; IntPtr.Zero while no unit is open.
    Public hUSBIODeviceWRITE As IntPtr = IntPtr.Zero

    ' Running while a unit is set up; the program enables it after a good ping and
    ' disables it after CloseUSB. Each tick pings the unit and stops when it is gone.
    Public WithEvents tmr_Watchdog As New System.Windows.Forms.Timer With {.Interval = 1000, .Enabled = False}

    Private m_bPipeIn As Byte
    Private m_bPipeOut As Byte
    Private m_boolDisposed As Boolean

    Public Sub New()
        pWriteBuffer = Marshal.AllocHGlobal(BUFFER_SIZE)
        pReadBuffer = Marshal.AllocHGlobal(BUFFER_SIZE)
        ClearBuffer(pWriteBuffer)
        ClearBuffer(pReadBuffer)
    End Sub

    ' True when a unit is connected and answers.
    Public Function PingOK() As Boolean
        If hUSBIODeviceWRITE = IntPtr.Zero Then
            hUSBIODeviceWRITE = OpenDevice()
        End If
        Return hUSBIODeviceWRITE <> IntPtr.Zero
    End Function

    ' Reports the in/out pipe numbers of the unit behind hDevice; 0 when there is none.
    Public Function GetEndpoints(hDevice As IntPtr, ByRef bPipeIn As Byte, ByRef bPipeOut As Byte) As Boolean
        bPipeIn = 0
        bPipeOut = 0
        Return hDevice <> IntPtr.Zero
    End Function

    Public Function SetConfiguration() As Boolean
        Return hUSBIODeviceWRITE <> IntPtr.Zero
    End Function

    Public Function DeviceSetPipes(bPipeIn As Byte, bPipeOut As Byte) As Boolean
        m_bPipeIn = bPipeIn
        m_bPipeOut = bPipeOut
        Return hUSBIODeviceWRITE <> IntPtr.Zero
    End Function

    ' Sends the first iCount bytes of pWriteBuffer. Returns the number of bytes sent (0 = failure).
    Public Function Write(iCount As Integer) As Integer
        If hUSBIODeviceWRITE = IntPtr.Zero OrElse iCount <= 0 OrElse iCount > BUFFER_SIZE Then Return 0
        Return SendBytes(iCount)
    End Function

    ' Reads up to iCount bytes into pReadBuffer; iRet gets the number read.
    ' Returns True when the read succeeded.
    Public Function Read(iCount As Integer, ByRef iRet As Integer) As Boolean
        iRet = 0
        If hUSBIODeviceWRITE = IntPtr.Zero OrElse iCount <= 0 OrElse iCount > BUFFER_SIZE Then Return False
        iRet = ReceiveBytes(iCount)
        Return iRet > 0
    End Function

    ' Releases the unit; the buffers stay usable for the next connection.
    Public Sub CloseUSB()
        tmr_Watchdog.Enabled = False
        If hUSBIODeviceWRITE <> IntPtr.Zero Then CloseDevice(hUSBIODeviceWRITE)
        hUSBIODeviceWRITE = IntPtr.Zero
    End Sub

    Private Sub tmr_Watchdog_Tick(sender As Object, e As EventArgs) Handles tmr_Watchdog.Tick
        If Not PingOK() Then CloseUSB()
    End Sub

    ' ---- transport: the emulated unit ----

    ' Answers waiting to be read, one block per Read.
    Private ReadOnly m_answers As New Queue(Of Byte())
    Private m_iPatient As Integer = -1
    ' Data bytes of the examination blocks received so far, and the last name of a new patient.
    Private ReadOnly m_received As New List(Of Byte)
    Private m_sNewPatient As String

    Private Shared Function RecordsFile() As String
        Return Environment.GetEnvironmentVariable("PDM_USBUNIT")
    End Function

    ' Looks for a unit of type iDeviceID; returns its handle or IntPtr.Zero.
    Protected Overridable Function OpenDevice() As IntPtr
        If String.IsNullOrEmpty(RecordsFile()) OrElse Not IO.File.Exists(RecordsFile()) Then Return IntPtr.Zero
        Return New IntPtr(1)
    End Function

    Protected Overridable Sub CloseDevice(hDevice As IntPtr)
        m_answers.Clear()
    End Sub

    ' Sends iCount bytes from pWriteBuffer; returns the number sent. Commands are
    ' &H10 'P' <command> [number high, low]: 0 count, 1 list, 2 examination count of a
    ' patient, 3 its examinations, 4 the data blocks of one examination, 5 and 6 the last and
    ' first name of a new patient (answered with its number), 8 delete a patient.
    ' Examinations come in as packets &H1E <length> <line high, low> <60 data bytes>,
    ' each block closed by &H1F <patient high, low> <0 for an examination's first block>; the
    ' first data block leads with the examination's own line at 16, as command 4 sends it.
    Protected Overridable Function SendBytes(iCount As Integer) As Integer
        Dim cmd(iCount - 1) As Byte
        Marshal.Copy(pWriteBuffer, cmd, 0, iCount)
        If cmd(0) = &H1E Then
            For p = 0 To iCount - 1 Step 64
                m_received.AddRange(cmd.Skip(p + 4).Take(Math.Min(60, iCount - p - 4)))
            Next
            Return iCount
        End If
        Dim lines As List(Of String) = IO.File.ReadAllLines(RecordsFile()).ToList()
        Dim patients = lines.Select(Function(l, i) New With {.Line = l, .Index = i}).Where(Function(x) x.Line.StartsWith("P;")).
            Select(Function(x) New With {x.Line, x.Index, .Number = CInt(x.Line.Split(";"c)(1))}).ToList()
        ' The position in the list of the patient with number n (-1: none), and the line after
        ' the last line of the patient at position iAt.
        Dim Find = Function(n As Integer) patients.FindIndex(Function(x) x.Number = n)
        Dim EndOf = Function(iAt As Integer) If(iAt + 1 < patients.Count, patients(iAt + 1).Index, lines.Count)
        ' The examination lines of the patient at position m_iPatient.
        Dim Exams = Function() As List(Of String)
                        If m_iPatient < 0 Then Return New List(Of String)
                        Dim iFirst As Integer = patients(m_iPatient).Index + 1
                        Return lines.GetRange(iFirst, EndOf(m_iPatient) - iFirst).Where(Function(l) l.StartsWith("E;")).ToList()
                    End Function
        If cmd(0) = &H1F AndAlso iCount >= 4 Then
            Dim iAt As Integer = Find(cmd(1) * 256 + cmd(2))
            Dim e As String = Text.Encoding.ASCII.GetString(m_received.Skip(16).Take(200).ToArray()).Split(ChrW(0))(0)
            If cmd(3) = 0 AndAlso iAt >= 0 AndAlso e.StartsWith("E;") Then
                lines.Insert(EndOf(iAt), e)
                IO.File.WriteAllLines(RecordsFile(), lines)
            End If
            m_received.Clear()
            m_answers.Enqueue(New Byte(63) {})
            Return iCount
        End If
        If iCount < 3 OrElse cmd(0) <> &H10 OrElse cmd(1) <> &H50 Then Return iCount
        Dim iNumber As Integer = If(iCount >= 5, cmd(3) * 256 + cmd(4), 0)
        Select Case cmd(2)
            Case &H0
                Dim answer(63) As Byte
                answer(1) = CByte(patients.Count \ 256) : answer(2) = CByte(patients.Count Mod 256)
                m_answers.Enqueue(answer)
            Case &H1
                For Each p In patients
                    Dim f() As String = p.Line.Split(";"c)
                    Dim d As Date = Date.Parse(f(4), Globalization.CultureInfo.InvariantCulture)
                    Dim rec(127) As Byte
                    rec(3) = CByte(p.Number \ 256) : rec(4) = CByte(p.Number Mod 256)
                    Text.Encoding.ASCII.GetBytes(f(2), 0, Math.Min(31, f(2).Length), rec, 5)
                    rec(50) = CByte(d.Day) : rec(51) = CByte(d.Month) : rec(52) = CByte(d.Year \ 256) : rec(53) = CByte(d.Year Mod 256)
                    Text.Encoding.ASCII.GetBytes(f(3), 0, Math.Min(31, f(3).Length), rec, 69)
                    m_answers.Enqueue(rec)
                Next
            Case &H2
                m_iPatient = Find(iNumber)
                Dim answer(63) As Byte
                Dim iExams As Integer = Exams().Count
                answer(0) = CByte(iExams \ 256) : answer(1) = CByte(iExams Mod 256)
                m_answers.Enqueue(answer)
            Case &H3
                For Each e In Exams()
                    Dim f() As String = e.Split(";"c)
                    Dim d As Date = Date.Parse(f(1), Globalization.CultureInfo.InvariantCulture)
                    Dim rec(63) As Byte
                    rec(1) = CByte(d.Day) : rec(2) = CByte(d.Month) : rec(3) = CByte(d.Year \ 256) : rec(4) = CByte(d.Year Mod 256)
                    rec(5) = CByte(d.Hour) : rec(6) = CByte(d.Minute) : rec(7) = CByte(d.Second)
                    rec(8) = CByte(f(2)) : rec(9) = CByte(f(3))
                    m_answers.Enqueue(rec)
                Next
            Case &H4
                ' Seven blocks of 256 bytes; bytes 8 and 9 of the first give one image, so no image
                ' packages follow. The examination's own record leads the first block.
                For j = 1 To 7
                    Dim block(255) As Byte
                    If j = 1 Then
                        block(9) = 1
                        Dim e As String = Exams()(iNumber)
                        Text.Encoding.ASCII.GetBytes(e, 0, Math.Min(200, e.Length), block, 16)
                    End If
                    m_answers.Enqueue(block)
                Next
            Case &H5
                m_sNewPatient = DeviceText(cmd, 3) & ";"
            Case &H6
                Dim iNew As Integer = patients.Select(Function(x) x.Number).DefaultIfEmpty(0).Max() + 1
                lines.Add("P;" & iNew & ";" & m_sNewPatient & DeviceText(cmd, 3) & ";" &
                          New Date(cmd(36) * 256 + cmd(37), cmd(35), cmd(34)).ToString("yyyy-MM-dd"))
                IO.File.WriteAllLines(RecordsFile(), lines)
                m_answers.Enqueue({CByte(iNew \ 256), CByte(iNew Mod 256)}.Concat(New Byte(61) {}).ToArray())
            Case &H8
                Dim iAt As Integer = Find(iNumber)
                If iAt >= 0 Then
                    lines.RemoveRange(patients(iAt).Index, EndOf(iAt) - patients(iAt).Index)
                    IO.File.WriteAllLines(RecordsFile(), lines)
                End If
        End Select
        Return iCount
    End Function

    ' The zero-ended name (at most 30 characters) from offset iAt of a record.
    Private Shared Function DeviceText(record() As Byte, iAt As Integer) As String
        Return Text.Encoding.ASCII.GetString(record, iAt, 31).Split(ChrW(0))(0)
    End Function

    ' Fills pReadBuffer with up to iCount bytes; returns the number received.
    Protected Overridable Function ReceiveBytes(iCount As Integer) As Integer
        If m_answers.Count = 0 Then Return 0
        Dim answer() As Byte = m_answers.Dequeue()
        Dim n As Integer = Math.Min(iCount, answer.Length)
        Marshal.Copy(answer, 0, pReadBuffer, n)
        Return n
    End Function

    Private Shared Sub ClearBuffer(p As IntPtr)
        Marshal.Copy(New Byte(BUFFER_SIZE - 1) {}, 0, p, BUFFER_SIZE)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If m_boolDisposed Then Return
        m_boolDisposed = True
        If disposing Then
            CloseUSB()
            tmr_Watchdog.Dispose()
        End If
        Marshal.FreeHGlobal(pWriteBuffer)
        Marshal.FreeHGlobal(pReadBuffer)
    End Sub

    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub

End Class
