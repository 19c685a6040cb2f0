' Stand-in for the USBIO driver of the USB control unit (the hand-held device).
' The program talks to the unit through two unmanaged buffers (pWriteBuffer,
' pReadBuffer) and Write(n) / Read(n, iRet). This base has no transport: no unit
' is ever found, PingOK is False, Write sends nothing and Read returns False with
' 0 bytes. A later transport only needs to fill in OpenDevice, SendBytes and
' ReceiveBytes.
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

    ' ---- transport (none yet) ----

    ' Looks for a unit of type iDeviceID; returns its handle or IntPtr.Zero.
    Protected Overridable Function OpenDevice() As IntPtr
        Return IntPtr.Zero
    End Function

    Protected Overridable Sub CloseDevice(hDevice As IntPtr)
    End Sub

    ' Sends iCount bytes from pWriteBuffer; returns the number sent.
    Protected Overridable Function SendBytes(iCount As Integer) As Integer
        Return 0
    End Function

    ' Fills pReadBuffer with up to iCount bytes; returns the number received.
    Protected Overridable Function ReceiveBytes(iCount As Integer) As Integer
        Return 0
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
