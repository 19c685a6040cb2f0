' Part of TempPat, this code keeps three shared byte arrays and two shared helper functions that
' need no instance. Eye2String maps a numeric eye code to a text label obtained through
' Language.T. CheckPrintBufferPatient opens a file and tests whether a fixed identifier string
' sits at a fixed position near its start. The two helpers share no state with each other or with
' the arrays, so they may be called in any order.
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class TempPat

#Region "Variables"
    ''' <summary>
    ''' Declared Public Shared, so one copy exists for the whole program, and any caller can read or
    ''' overwrite its elements at run time because nothing here guards the contents.
    ''' </summary>
    Public Shared bWind2Dos() As Byte = New Byte() { _
        33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33 _
        , 33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33 _
        , 33, 33, 33, 33, 33, 33, 33, 33, 32, 213, 34, 35 _
        , 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47 _
        , 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59 _
        , 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71 _
        , 72, 73, 74, 75, 76, 77, 78, 79, 80, 81, 82, 83 _
        , 84, 85, 86, 87, 88, 89, 90, 91, 92, 93, 94, 95 _
        , 96, 97, 98, 99, 100, 101, 102, 103, 104, 105, 106, 107 _
        , 108, 109, 110, 111, 112, 113, 114, 115, 116, 117, 118, 119 _
        , 120, 121, 122, 123, 124, 125, 126, 33, 159, 176 _
        , 177, 178, 179, 180, 185, 186, 187, 188, 191, 192, 193, 194 _
        , 195, 196, 197, 200, 201, 202, 203, 204, 205, 206, 33, 217 _
        , 218, 219, 220, 223, 242, 247, 250, 173, 189, 156, 207, 190 _
        , 221, 245, 249, 184, 166, 174, 170, 251, 169, 254, 248, 241 _
        , 253, 252, 239, 230, 244, 240, 255, 238, 167, 175, 172, 171 _
        , 243, 168, 183, 181, 182, 199, 142, 143, 146, 128, 212, 144 _
        , 210, 211, 222, 214, 215, 216, 209, 165, 227, 224, 226, 229 _
        , 153, 158, 157, 235, 233, 234, 154, 237, 232, 225, 133, 160 _
        , 131, 198, 132, 134, 145, 135, 138, 130, 136, 137, 141, 161 _
        , 140, 139, 208, 164, 149, 162, 147, 228, 148, 246, 155, 151 _
        , 163, 150, 129, 236, 231, 152}

    ''' <summary>
    ''' Like the array above, this is a single shared, writable table, and neither function in this
    ''' class reads it.
    ''' </summary>
    Public Shared bDos2Wind() As Byte = New Byte() { _
        33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33 _
        , 33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33, 33 _
        , 33, 33, 33, 33, 33, 33, 33, 33, 32, 33, 34, 35 _
        , 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47 _
        , 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59 _
        , 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71 _
        , 72, 73, 74, 75, 76, 77, 78, 79, 80, 81, 82, 83 _
        , 84, 85, 86, 87, 88, 89, 90, 91, 92, 93, 94, 95 _
        , 96, 97, 98, 99, 100, 101, 102, 103, 104, 105, 106, 107 _
        , 108, 109, 110, 111, 112, 113, 114, 115, 116, 117, 118, 119 _
        , 120, 121, 122, 123, 124, 125, 126, 33, 199, 252, 233 _
        , 226, 228, 224, 229, 231, 234, 235, 232, 239, 238, 236, 196 _
        , 197, 201, 230, 198, 244, 246, 242, 251, 249, 255, 214, 220 _
        , 248, 163, 216, 215, 128, 225, 237, 243, 250, 241, 209, 170 _
        , 186, 191, 174, 172, 189, 188, 161, 171, 187, 129, 130, 131 _
        , 132, 133, 193, 194, 192, 169, 134, 135, 136, 137, 162, 165 _
        , 138, 139, 140, 141, 142, 143, 144, 227, 195, 145, 146, 147 _
        , 148, 149, 150, 151, 164, 240, 208, 202, 203, 200, 33, 205 _
        , 206, 207, 153, 154, 155, 156, 166, 204, 157, 211, 223, 212 _
        , 210, 245, 213, 181, 254, 222, 218, 219, 217, 253, 221, 185 _
        , 180, 183, 177, 158, 190, 182, 167, 247, 159, 176, 168, 160 _
        , 173, 179, 178, 175, 184}

    ''' <summary>
    ''' This is also shared and writable, and it is independent of the two tables above.
    ''' </summary>
    Public Shared bIso646ToWin() As Byte = New Byte() { _
            0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 _
            , 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23 _
        , 24, 25, 26, 27, 28, 29, 30, 31, 32, 33, 34, 35 _
        , 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47 _
        , 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59 _
        , 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71 _
        , 72, 73, 74, 75, 76, 77, 78, 79, 80, 81, 82, 83 _
        , 84, 85, 86, 87, 88, 89, 90, 196, 214, 220, 94, 95 _
        , 96, 97, 98, 99, 100, 101, 102, 103, 104, 105, 106, _
        107 _
        , 108, 109, 110, 111, 112, 113, 114, 115, 116, 117, 118, 119 _
        , 120, 121, 122, 228, 246, 252, 223, 127, 128, 252, 130, 131 _
        , 228, 133, 134, 135, 136, 137, 138, 139, 140, 141, 196, 143 _
        , 144, 145, 146, 147, 246, 149, 150, 151, 152, 214, 220, 155 _
        , 156, 157, 158, 159, 160, 161, 162, 163, 164, 165, 166, 167 _
        , 168, 169, 170, 171, 172, 173, 174, 175, 176, 177, 178, 179 _
        , 180, 181, 182, 183, 184, 185, 186, 187, 188, 189, 190, 191 _
        , 192, 193, 194, 195, 196, 197, 198, 199, 200, 201, 202, 203 _
        , 204, 205, 206, 207, 208, 209, 210, 211, 212, 213, 214, 215 _
            , 216, 217, 218, 219, 220, 221, 222, 223, 224, 223, 226, 227, 228, 229, 230, 231, 232 _
        , 233, 234, 235, 236, 237, 238, 239, 240, 241, 242, 243, 244, 245, 246, 247, 248, 249 _
        , 250, 251, 252, 253, 254, 255}
#End Region

    ''' <summary>
    ''' Any code outside the listed cases, such as 0 or 4, leaves s at its initial empty string, so
    ''' callers get "" rather than an error.
    ''' </summary>
    Public Shared Function Eye2String(bEye As Byte) As String
        Dim s As String = ""
        Select Case bEye
            ' Two distinct codes, 2 and 82, give the same label, as do 1 and 76 below. Each label
            ' comes from Language.T, called with a numeric key and an English string.
            Case 2, 82
                s = Language.T(702, "Right")
            Case 1, 76
                s = Language.T(701, "Left")
            Case 3
                s = Language.T(707, "Binocular")
            Case 5
                s = Language.T(703, "L. C. lens")
            Case 6
                s = Language.T(704, "R. C. lens")
            Case 15
                s = Language.T(705, "L. Power")
            Case 16
                s = Language.T(706, "R. Power")
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Returns True only when the file exists and the text stored from byte offset 337 onward
    ''' equals the literal compared below. A missing file or any other text gives False.
    ''' </summary>
    Public Shared Function CheckPrintBufferPatient(ByVal sFile As String) As Boolean
        Dim pr As BinaryReader
        Dim FS As FileStream
        Dim l As Integer
        Dim b() As Byte
        Dim s As String
        Dim n As Integer

        ' Assigning to the function name sets the default result, so every path that does not
        ' reach the match returns False.
        CheckPrintBufferPatient = False
        If System.IO.File.Exists(sFile) Then
            FS = New FileStream(sFile, FileMode.Open, FileAccess.Read)
            pr = New BinaryReader(FS)
            l = CInt(pr.BaseStream.Length)
            ' ReadBytes returns fewer than 1024 bytes for a short file, so b may be shorter than
            ' the offsets read below.
            b = pr.ReadBytes(1024)
            s = ""
            ' Reads at most 32 characters from offsets 337 through 368, turning each byte into one
            ' character with Chr. It stops early at a zero byte or at the end of the buffer. For
            ' example, a 300-byte file gives an empty s and therefore False.
            For n = 1 To 32
                If 336 + n >= b.Length OrElse b(336 + n) = 0 Then Exit For
                s = s & Chr(b(336 + n))
            Next
            ' The literal has 23 characters, so the byte right after it must be zero or lie past
            ' the end of the data. Otherwise the loop keeps appending characters and s no longer
            ' matches.
            If s = "1.3.6.1.4.1.34714.65000" Then CheckPrintBufferPatient = True
            pr.Close()
            FS.Close()
        End If
    End Function

End Class
