Imports System.IO

''' <summary>
''' The examination devices this program knows. Slot i of aDevices holds device number i by
''' default; go.xml (Settings.ReadSettings) fills in program file, data path, name and flags.
''' </summary>
Public Class Devices

    ' Set in PatientDataManagement_Load from the assembly name.
    Public Shared OEM_VENDORNAME As String = ""
    Public Shared iDevicesCount As Integer = 26

    Public Structure sDevice
        Public iNumber As Integer
        ' Second record number shown for this device, -1 when it has only one.
        Public iNumber2 As Integer
        Public sName As String
        Public sDeviceName As String
        Public sAETitle As String
        Public bEnabled As Boolean
        Public bWritePermission As Boolean
        Public bKnowsQuotes As Boolean
        Public bKnowsRelFolder As Boolean
        Public bKnowsMultipleDevices As Boolean
        Public sProgramFile As String
        Public sProgramFileShort As String
        Public sProgramPath As String
        Public sDataPath As String
        Public sDataPathShort As String
        Public sAdditionalArguments As String

        ' The CallAll dialog lists the structures themselves.
        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Structure

    ' Settings.ReadIniFile walks slots 0 to 255.
    Public aDevices(255) As sDevice

    Public Sub New()
        Dim i As Integer
        For i = 1 To iDevicesCount
            aDevices(i).iNumber = i
            aDevices(i).iNumber2 = -1
            aDevices(i).sName = "Device " & i.ToString
            aDevices(i).sDeviceName = ""
            aDevices(i).sAETitle = ""
            aDevices(i).sProgramFile = ""
            aDevices(i).sProgramFileShort = ""
            aDevices(i).sProgramPath = ""
            aDevices(i).sDataPath = ""
            aDevices(i).sDataPathShort = ""
            aDevices(i).sAdditionalArguments = ""
        Next
        ' Names the program's comments give the slots.
        aDevices(1).sName = "HRT"
        aDevices(2).sName = "O800"
        aDevices(3).sName = "Topo"
        aDevices(9).sName = "SBusi"
        aDevices(10).sName = "IO"
        aDevices(11).sName = "NIDEK"
        aDevices(12).sName = "OPD-Staves III"
        aDevices(13).sName = "Galilei"
        aDevices(17).sName = "AL1"
        aDevices(18).sName = "Cassini"
        aDevices(19).sName = "OQAS"
        aDevices(20).sName = "PolarizeD"
        aDevices(21).sName = "ORA"
        aDevices(22).sName = "Longbow"
        aDevices(23).sName = "Macari"
        aDevices(26).sName = "Tomey TMS-4"
        ' Right/left pairs whose records carry both numbers (TempPat.DeviceNumberValid).
        For i = 13 To 16
            aDevices(i).iNumber2 = i - 10
        Next
    End Sub

    ''' <summary>Name of the device with this number, or the number itself when none has it.</summary>
    Public Function DeviceNumber2Text(ByVal iNumber As Integer) As String
        Dim i As Integer = DeviceNumber2Index(iNumber, False)
        If i > 0 Then Return aDevices(i).sName
        Return iNumber.ToString
    End Function

    ''' <summary>Slot of the device with this number (also by its second number); 0 when none.
    ''' With boolEnabledOnly, only enabled devices count.</summary>
    Public Function DeviceNumber2Index(ByVal iNumber As Integer, ByVal boolEnabledOnly As Boolean) As Integer
        Dim i As Integer
        For i = 1 To iDevicesCount
            If (aDevices(i).iNumber = iNumber Or aDevices(i).iNumber2 = iNumber) And (aDevices(i).bEnabled Or Not boolEnabledOnly) Then
                Return i
            End If
        Next
        Return 0
    End Function

    ''' <summary>Expands system folders written as %NAME% in a configured path.</summary>
    Public Function resubstSystemPaths(ByVal sPath As String) As String
        Return Environment.ExpandEnvironmentVariables(If(sPath, ""))
    End Function

End Class
