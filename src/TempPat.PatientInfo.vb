' Reads the fixed 1024-byte header of a patient card file and turns its byte fields into patient
' data: sex, names, date of birth, ID, five comments, flags and a stored codepage.
' GetPatientInfoFromFile is the main reader. GetPatientinfoFromFileGeneric decodes the same fields
' with a codepage given by the caller. GetPatientinfoFromFileGO2x runs the main reader first, then
' re-decodes the names with the configured GO2x source and target codepages to see whether they
' would change. CheckIdentical compares a file's decoded header with expected values, and the two
' hash-name functions call it to pick a file name in a folder, stopping at a file that already
' holds the same patient.
Option Explicit On
Option Strict On

Imports System.Convert
Imports System.IO
Imports System.IO.Compression
Imports System.Text




Partial Public Class TempPat

    ''' <summary>
    ''' Decodes the header using the offsets shared with GetPatientInfoFromFile: sex at byte 3, last
    ''' name 4-33, first name 34-63, birth date digits 64-74, flags 100-101, ID 337-368, five
    ''' 50-byte comments from 400 to 649, a card file name 650-699 and a big-endian codepage at
    ''' 1020-1023. Text fields end at their first zero byte. Names are decoded as code page 437 when
    ''' every name byte passes IsDOSchar and every ID, comment and file-name byte passes IsAscii;
    ''' otherwise they are decoded with iSourceCodepage.
    ''' </summary>
    Shared Sub GetPatientinfoFromFileGeneric(sFile As String, iSourceCodepage As Integer, ByRef bSex As Byte, ByRef sLastName As String, ByRef sFirstName As String, ByRef dDate As Date, ByRef sID As String, ByRef sComment1 As String, ByRef sComment2 As String, ByRef sComment3 As String, ByRef sComment4 As String, ByRef sComment5 As String, ByRef bY2K_OK As Boolean, ByRef iFlags As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim bBuffer() As Byte

        Dim dFileDate As Date
        Dim bCheckDOSchar As Boolean
        Dim b As Byte
        Dim b4() As Byte
        Dim bLastName() As Byte
        Dim bFirstName() As Byte
        Dim bID() As Byte

        Dim strDate As String
        Dim iYear As Integer

        Dim codepage As Int32

        Dim sIDstring As String
        Dim sLastNameASCII As String

        Dim destinationEncoding As System.Text.Encoding
        Dim sourceEncoding As System.Text.Encoding

        Dim FHAND As FileStream
        Dim bFileINfo As BinaryReader

        dFileDate = Nothing
        bCheckDOSchar = True

        ' FileShare.Read Or FileShare.Delete lets others read or delete the file while it is open.
        ' Only the first 1024 bytes are read; a shorter file is reported and every ByRef output
        ' keeps the value the caller passed in.
        FHAND = New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Delete)
        bFileINfo = New BinaryReader(FHAND)
        bBuffer = bFileINfo.ReadBytes(1024)
        bFileINfo.Close()
        FHAND.Close()

        If bBuffer.Length <> 1024 Then
            MessageBox.Show("Error in File: " & System.IO.Path.GetFileName(sFile))
            Exit Sub
        End If
        ' The sex code is passed on as the raw byte, with no check of its value.
        bSex = bBuffer(3)

        'GO 1.92
        '==========================================================================
        'Familienname
        j = 0
        ' The first pass counts the bytes before the first zero (at most 30) so the array can be
        ' sized exactly, with j-1 as the upper bound. For example, "MAIER" followed by a zero
        ' gives j = 5 and bLastName(4). Any byte that fails IsDOSchar rules out the code page 437
        ' path.
        For i = 4 To 33 Step 1
            b = bBuffer(i)
            If b <> 0 Then

                j = j + 1
                If Not IsDOSchar(b) Then bCheckDOSchar = False
            End If
            If b = 0 Then Exit For
        Next i
        If j > 0 Then j = j - 1
        ReDim bLastName(j)

        j = 0
        ' The second pass copies the same bytes; because the first loop stopped at the first zero,
        ' the copied bytes are contiguous and fill the array.
        For i = 4 To 33 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                bLastName(j) = b
                j = j + 1
            End If
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'Vorname
        j = 0
        ' Same two-pass extraction for the first-name field, 30 bytes from offset 34.
        For i = 34 To 63 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                j = j + 1
                If Not IsDOSchar(b) Then bCheckDOSchar = False
            End If
            If b = 0 Then Exit For
        Next i
        If j > 0 Then j = j - 1
        ReDim bFirstName(j)

        j = 0
        For i = 34 To 63 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                bFirstName(j) = b
                j = j + 1
            End If
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'DOB
        strDate = ""
        ' Only ASCII digits (48-57) are kept, so separators are dropped; the digits are read as
        ' DDMMYYCC, with YY the year within the century and CC the century.
        For i = 64 To 74 Step 1
            b = bBuffer(i)
            If b > 47 And b < 58 Then strDate = strDate & Microsoft.VisualBasic.Chr(b)
        Next i
        ' dFileDate is Nothing, so the date starts at 1 January of year 1 and each part is added
        ' as an offset.
        dDate = dFileDate
        'YYY
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 5, 2)))
        ' A year part of 00 adds nothing here and leaves year 1; the century step below subtracts
        ' one to make up for it.
        If iYear > 0 Then
            dDate = dDate.AddYears(iYear - 1)
        End If

        'YYYY
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 7, 2)))
        bY2K_OK = True
        ' A missing or zero century defaults to 19 and sets bY2K_OK to False, so the six digits
        ' 150385 give 1985 with bY2K_OK False.
        If iYear = 0 Then
            iYear = 19
            bY2K_OK = False
        End If
        iYear = iYear * 100
        ' Worked example: the digits 15038519 give year 85, plus 1900 makes 1985, then
        ' AddMonths(2) gives March and AddDays(14) gives the 15th, so 15 March 1985. With 01010020
        ' the year step adds nothing, the century step adds 1999 to year 1, and the result is 1
        ' January 2000.
        If CInt(Val(Microsoft.VisualBasic.Mid(strDate, 5, 2))) = 0 Then iYear = iYear - 1
        dDate = dDate.AddYears(iYear)

        'MM
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 3, 2)))
        ' A zero month or day adds nothing, so a missing part falls back to January or to the
        ' first of the month.
        If iYear > 0 Then
            dDate = dDate.AddMonths(iYear - 1)
        End If
        'DD
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 1, 2)))
        If iYear > 0 Then
            dDate = dDate.AddDays(iYear - 1)
        End If

        iFlags = Int(0)
        ' Flags are a big-endian 16-bit value from bytes 100 and 101, so 0x01 0x02 gives 258; the
        ' Integer multiplier 256 widens the Byte, which keeps the product from overflowing.
        iFlags = CInt(bBuffer(100) * 256 + bBuffer(101))
        '==========================================================================
        'PatID
        j = 0
        sID = ""
        ' The ID is built as a string by applying Chr to each byte. Its bytes, and those of the
        ' comments and the card file name below, are tested with IsAscii, and any failure turns
        ' off the code page 437 path.
        For i = 337 To 368 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                j = j + 1
                sID = sID & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        If j > 0 Then j = j - 1
        ReDim bID(j)

        j = 0
        For i = 337 To 368 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                bID(j) = b
                j = j + 1
            End If
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        sComment1 = ""
        ' Five comment fields of 50 bytes each, at 400, 450, 500, 550 and 600, are read the same
        ' way and returned as Chr-mapped strings with no codepage decoding.
        For i = 400 To 449 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment1 = sComment1 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment2 = ""
        For i = 450 To 499 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment2 = sComment2 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment3 = ""
        For i = 500 To 549 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment3 = sComment3 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment4 = ""
        For i = 550 To 599 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment4 = sComment4 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment5 = ""
        For i = 600 To 649 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment5 = sComment5 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'FileName on Patient Card
        sLastNameASCII = ""
        ' Bytes 650-699 take part in the IsAscii check in the same way as the comments.
        For i = 650 To 699 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sLastNameASCII = sLastNameASCII & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'Codepage
        codepage = Int(0)
        ' Bytes 1020-1023 form a big-endian 32-bit codepage. A first byte of 0x80 or more sets the
        ' sign bit and gives a negative value without overflow, because the shift is bitwise. The
        ' single value &H20200D0A is then treated as 0.
        k = CInt(bBuffer(1020))
        codepage = codepage + (k << 24)
        k = CInt(bBuffer(1021))
        codepage = codepage + (k << 16)
        k = CInt(bBuffer(1022))
        codepage = codepage + (k << 8)
        k = CInt(bBuffer(1023))
        codepage = codepage + (k)
        '==========================================================================
        If codepage = &H20200D0A Then codepage = 0
        '==========================================================================

        destinationEncoding = Encoding.GetEncoding(1252)
        ' Code page 437 decodes DOS-style names, and 1252 turns the Chr-built ID string back into
        ' bytes.
        sourceEncoding = Encoding.GetEncoding(437)


        ' When every checked byte passed, the names are decoded as code page 437. Otherwise the
        ' caller's codepage is tried; if GetEncoding rejects it, the failure is logged and shown,
        ' and Encoding.Default is used instead.
        If bCheckDOSchar Then
            sLastName = sourceEncoding.GetString(bLastName)
            sFirstName = sourceEncoding.GetString(bFirstName)
            b4 = destinationEncoding.GetBytes(sID)
            sID = sourceEncoding.GetString(b4)
        Else

            Try
                sourceEncoding = Encoding.GetEncoding(iSourceCodepage)
            Catch ex As Exception
                Call PatientDataManagement.ExceptionMessage(ex, "File: " & sFile & " is corrupt.", False)
                MessageBox.Show("File: " & sFile & " is corrupt.")
                sourceEncoding = Encoding.Default
                codepage = sourceEncoding.CodePage
            End Try


        End If

        ' This block runs after either branch and sets the final names from sourceEncoding, which
        ' is 437 or the codepage chosen above.
        sLastName = sourceEncoding.GetString(bLastName)
        sFirstName = sourceEncoding.GetString(bFirstName)
        sIDstring = sID
        sID = ""
        ' Each ID character is mapped through bDos2Wind by its Asc value; the string is then
        ' turned into 1252 bytes and decoded with the source encoding.
        For i = 1 To Len(sIDstring)
            sID = sID & Chr(bDos2Wind(Asc(Microsoft.VisualBasic.Mid(sIDstring, i, 1))))
        Next i
        b4 = destinationEncoding.GetBytes(sID)
        sID = sourceEncoding.GetString(b4)


    End Sub


    ''' <summary>
    ''' Returns True when decoding the names with the configured GO2x source codepage and reading
    ''' them under the GO2x target codepage gives different names from GetPatientInfoFromFile. All
    ''' ByRef outputs come from GetPatientInfoFromFile first. Only when the file's stored codepage
    ''' equals iSourceSollCodepage are sLastName, sFirstName and iCodePage replaced with the
    ''' converted values. A short file or a codepage mismatch returns False.
    ''' </summary>
    Public Shared Function GetPatientinfoFromFileGO2x(sFile As String,
                                                  iSourceSollCodepage As Integer,
                                                  ByRef bSex As Byte,
                                                  ByRef sLastName As String,
                                                  ByRef sFirstName As String,
                                                  ByRef dDate As Date,
                                                  ByRef sID As String,
                                                  ByRef sComment1 As String,
                                                  ByRef sComment2 As String,
                                                  ByRef sComment3 As String,
                                                  ByRef sComment4 As String,
                                                  ByRef sComment5 As String,
                                                  ByRef bY2K_OK As Boolean,
                                                  ByRef iFlags As Integer,
                                                  ByRef iCodePage As Integer) As Boolean

        Dim i As Integer
        Dim k As Integer
        Dim codepage As Integer
        Dim b As Byte
        Dim b4() As Byte

        Dim destinationEncoding As System.Text.Encoding
        Dim sourceEncoding As System.Text.Encoding
        Dim FHAND As FileStream
        Dim bFileINfo As BinaryReader
        Dim bBuffer() As Byte
        Dim bAbort As Boolean

        Dim sFirstNameTemp, sLastNameTemp As String

        bAbort = False
        ' Runs the main reader first so every output is filled, and keeps its names for comparison
        ' with the converted ones.
        Call GetPatientInfoFromFile(sFile, bSex, sLastName, sFirstName, dDate, sID, sComment1, sComment2, sComment3, sComment4, sComment5, bY2K_OK, iFlags, iCodePage)

        sFirstNameTemp = sFirstName
        sLastNameTemp = sLastName

        FHAND = New FileStream(sFile, FileMode.Open, FileAccess.Read)
        bFileINfo = New BinaryReader(FHAND)
        bBuffer = bFileINfo.ReadBytes(1024)
        bFileINfo.Close()
        FHAND.Close()

        If bBuffer.Length <> 1024 Then
            Exit Function
        End If

        'Codepage
        codepage = Int(0)
        k = CInt(bBuffer(1020))
        codepage = codepage + (k << 24)
        k = CInt(bBuffer(1021))
        codepage = codepage + (k << 16)
        k = CInt(bBuffer(1022))
        codepage = codepage + (k << 8)
        k = CInt(bBuffer(1023))
        codepage = codepage + k
        '==========================================================================
        If codepage = &H20200D0A Then codepage = 0
        '==========================================================================
        'versuchter übertragungsrichtung im editmode ist neuesSoft
        If codepage = iSourceSollCodepage Then
            ' Despite its name, this array takes the last-name field (bytes 4-33), and the result
            ' goes to sLastName as in GetPatientInfoFromFile. Each byte is mapped through
            ' bDos2Wind first, and the 31 slots cover the 30-byte field.
            Dim bFirstNameTemp(30) As Byte

            sLastName = ""
            Dim j As Integer
            j = 0
            For i = 4 To 33 Step 1
                b = bBuffer(i)
                If b <> 0 Then
                    bFirstNameTemp(j) = bDos2Wind(b)
                    j = j + 1
                End If
                If b = 0 Then Exit For
            Next i
            ' Trims the array to the bytes read; with an empty field j is 0, ReDim Preserve to -1
            ' leaves a zero-length array, and the name becomes an empty string.
            ReDim Preserve bFirstNameTemp(j - 1)

            ' Likewise, this array holds the first-name field (bytes 34-63) and feeds sFirstName.
            Dim bLastNameTemp(30) As Byte
            sFirstName = ""
            j = 0
            For i = 34 To 63 Step 1
                b = bBuffer(i)
                If b <> 0 Then
                    bLastNameTemp(j) = bDos2Wind(b)
                    j = j + 1
                End If
                If b = 0 Then Exit For

            Next i
            ReDim Preserve bLastNameTemp(j - 1)

            ' Source and target codepages come from the settings, not from the file, and iCodePage
            ' reports the target. An invalid setting makes GetEncoding throw to the caller.
            sourceEncoding = Encoding.GetEncoding(CInt(Main.GLB_Settings.uiGO2xCodepageSource))
            destinationEncoding = Encoding.GetEncoding(CInt(Main.GLB_Settings.uiGO2xCodepageTarget))
            iCodePage = CInt(Main.GLB_Settings.uiGO2xCodepageTarget)

            'DOS?ANSI?

            sLastName = sourceEncoding.GetString(bFirstNameTemp)
            ' The bytes are decoded with the source, encoded again with the source, and those
            ' bytes are decoded as the target codepage, so text from the source is reinterpreted
            ' under the target.
            b4 = sourceEncoding.GetBytes(sLastName)
            sLastName = destinationEncoding.GetString(b4)


            sFirstName = sourceEncoding.GetString(bLastNameTemp)
            b4 = sourceEncoding.GetBytes(sFirstName)
            sFirstName = destinationEncoding.GetString(b4)


            ' A difference in either name from the main reader's result sets the abort flag that
            ' is returned.
            If (sFirstNameTemp = sFirstName And sLastNameTemp = sLastName) = False Then

                bAbort = True
            End If

        End If

        Return bAbort

    End Function

    ''' <summary>
    ''' Main reader, with the same field layout and date rules as GetPatientinfoFromFileGeneric.
    ''' Here the ID is kept as raw bytes, and the names and ID are decoded with the codepage stored
    ''' in the file, which is returned in iCodePage. The card file name field is read but not
    ''' returned.
    ''' </summary>
    Public Shared Sub GetPatientInfoFromFile(sFile As String, ByRef bSex As Byte, ByRef sLastName As String, ByRef sFirstName As String, ByRef dDate As Date, ByRef sID As String, ByRef sComment1 As String, ByRef sComment2 As String, ByRef sComment3 As String, ByRef sComment4 As String, ByRef sComment5 As String, ByRef bY2K_OK As Boolean, ByRef iFlags As Integer, ByRef iCodePage As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim bBuffer() As Byte

        Dim dFileDate As Date
        Dim bCheckDOSchar As Boolean
        Dim b As Byte
        Dim b4() As Byte
        Dim bFirstName() As Byte
        Dim bLastName() As Byte

        Dim strDate As String
        Dim iYear As Integer


        Dim destinationEncoding As System.Text.Encoding
        Dim sourceEncoding As System.Text.Encoding

        Dim FHAND As FileStream
        Dim bFileINfo As BinaryReader

        dFileDate = Nothing
        bCheckDOSchar = True

        ' As in the generic reader, a file shorter than 1024 bytes is reported by message box, and
        ' every ByRef output keeps its incoming value.
        FHAND = New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Delete)
        bFileINfo = New BinaryReader(FHAND)
        bBuffer = bFileINfo.ReadBytes(1024)
        bFileINfo.Close()
        FHAND.Close()

        If bBuffer.Length <> 1024 Then
            MessageBox.Show("Error in File: " & System.IO.Path.GetFileName(sFile))
            Exit Sub
        End If
        bSex = bBuffer(3)

        'GO 1.92
        '==========================================================================
        'Familienname
        j = 0
        For i = 4 To 33 Step 1
            b = bBuffer(i)
            If b <> 0 Then

                j = j + 1
                If Not IsDOSchar(b) Then bCheckDOSchar = False
            End If
            If b = 0 Then Exit For
        Next i
        If j > 0 Then j = j - 1
        ReDim bLastName(j)

        j = 0
        For i = 4 To 33 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                bLastName(j) = b
                j = j + 1
            End If
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'Vorname
        j = 0
        For i = 34 To 63 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                j = j + 1
                If Not IsDOSchar(b) Then bCheckDOSchar = False
            End If
            If b = 0 Then Exit For
        Next i
        If j > 0 Then j = j - 1
        ReDim bFirstName(j)

        j = 0
        For i = 34 To 63 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                bFirstName(j) = b
                j = j + 1
            End If
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'DOB
        strDate = ""
        For i = 64 To 74 Step 1
            b = bBuffer(i)
            If b > 47 And b < 58 Then strDate = strDate & Microsoft.VisualBasic.Chr(b)
        Next i
        dDate = dFileDate
        'YYY
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 5, 2)))
        If iYear > 0 Then
            dDate = dDate.AddYears(iYear - 1)
        End If

        'YYYY
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 7, 2)))
        bY2K_OK = True
        If iYear = 0 Then
            iYear = 19
            bY2K_OK = False
        End If
        iYear = iYear * 100
        If CInt(Val(Microsoft.VisualBasic.Mid(strDate, 5, 2))) = 0 Then iYear = iYear - 1
        dDate = dDate.AddYears(iYear)

        'MM
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 3, 2)))
        If iYear > 0 Then
            dDate = dDate.AddMonths(iYear - 1)
        End If
        'DD
        iYear = CInt(Val(Microsoft.VisualBasic.Mid(strDate, 1, 2)))
        If iYear > 0 Then
            dDate = dDate.AddDays(iYear - 1)
        End If

        '==========================================================================
        'PatID
        j = 0
        ' Unlike the generic reader, the ID bytes are collected into b4, tested with IsDOSchar,
        ' and decoded with the chosen encoding below.
        For i = 337 To 368 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                j = j + 1
                If Not IsDOSchar(b) Then bCheckDOSchar = False
            End If
            If b = 0 Then Exit For
        Next i
        If j > 0 Then j = j - 1
        ReDim b4(j)

        j = 0
        For i = 337 To 368 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                b4(j) = b
                j = j + 1
            End If
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        sComment1 = ""
        For i = 400 To 449 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment1 = sComment1 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment2 = ""
        For i = 450 To 499 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment2 = sComment2 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment3 = ""
        For i = 500 To 549 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment3 = sComment3 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment4 = ""
        For i = 550 To 599 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment4 = sComment4 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        sComment5 = ""
        For i = 600 To 649 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sComment5 = sComment5 & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'FileName on Patient Card
        Dim sFileName As String
        sFileName = ""
        For i = 650 To 699 Step 1
            b = bBuffer(i)
            If b <> 0 Then
                sFileName = sFileName & Chr(b)
            End If
            If Not IsAscii(b) Then bCheckDOSchar = False
            If b = 0 Then Exit For
        Next i
        '==========================================================================
        'FLAGS
        iFlags = Int(0)
        iFlags = CInt(bBuffer(100) * 256 + bBuffer(101))
        '==========================================================================
        'Codepage
        iCodePage = Int(0)
        ' Same big-endian codepage as in the other readers; for example, bytes 00 00 04 E4 give
        ' 1252. A negative result from a high first byte falls through to the standard-codepage
        ' branch.
        k = CInt(bBuffer(1020))
        iCodePage = iCodePage + (k << 24)
        k = CInt(bBuffer(1021))
        iCodePage = iCodePage + (k << 16)
        k = CInt(bBuffer(1022))
        iCodePage = iCodePage + (k << 8)
        k = CInt(bBuffer(1023))
        iCodePage = iCodePage + k
        '==========================================================================
        If iCodePage = &H20200D0A Then iCodePage = 0
        '==========================================================================
        destinationEncoding = Encoding.GetEncoding(1252)
        sourceEncoding = Encoding.GetEncoding(437)

        ' 65001 decodes names and ID as UTF-8; every other value goes through the
        ' range check below.
        If iCodePage = 65001 Then
            sourceEncoding = Text.Encoding.UTF8

            sLastName = sourceEncoding.GetString(bLastName)
            sFirstName = sourceEncoding.GetString(bFirstName)
            sID = ztrim(sourceEncoding.GetString(b4))

        Else

            ' Values 2 to 65535 are tried as a codepage. Zero (including the special pattern
            ' turned into 0), 1, negative and larger values use the configured standard codepage
            ' instead. Either failure is logged and shown, and Encoding.Default's codepage is then
            ' returned in iCodePage.
            If iCodePage > 1 And iCodePage < 65536 Then 'Value ist richtig=im Bereich der möglichen Eingabewerte
                Try
                    sourceEncoding = Encoding.GetEncoding(iCodePage)
                Catch ex As Exception
                    Call PatientDataManagement.ExceptionMessage(ex, "File: " & sFile & " is corrupt.", False)
                    MessageBox.Show("File: " & sFile & " is corrupt.")
                    sourceEncoding = Encoding.Default
                    iCodePage = sourceEncoding.CodePage
                End Try
            Else
                Try
                    sourceEncoding = Encoding.GetEncoding(CInt(Main.GLB_Settings.uiStandardCodepage))
                    iCodePage = CInt(Main.GLB_Settings.uiStandardCodepage)
                Catch ex As Exception
                    Call PatientDataManagement.ExceptionMessage(ex, "Standard encoding is not valid. Codepage" & CStr(Main.GLB_Settings.uiStandardCodepage), False)
                    MessageBox.Show("Standard encoding is not valid. Codepage" & CStr(Main.GLB_Settings.uiStandardCodepage))
                    sourceEncoding = Encoding.Default
                    iCodePage = sourceEncoding.CodePage
                End Try
            End If

            ' Names are decoded without trimming; only the ID goes through ztrim.
            sLastName = sourceEncoding.GetString(bLastName)
            sFirstName = sourceEncoding.GetString(bFirstName)
            sID = ztrim(sourceEncoding.GetString(b4))

        End If


    End Sub


    ''' <summary>
    ''' Reads the file with GetPatientInfoFromFile and returns True only when the last and first
    ''' names match ignoring case (via ToUpper) and the date of birth and ID match exactly. The
    ''' locals start empty, so a file too short to read is compared as empty names and the default
    ''' Date.
    ''' </summary>
    Public Shared Function CheckIdentical(sFile As String,
                                          sLastNameSoll As String,
                                          sFirstNameSoll As String,
                                          dDOBSoll As Date,
                                          sIDSoll As String) As Boolean


        Dim bSex As Byte
        Dim sLastName As String
        Dim sFirstName As String
        Dim dDOB As Date
        Dim sID As String

        Dim sComment1 As String = ""
        Dim sComment2 As String = ""
        Dim sComment3 As String = ""
        Dim sComment4 As String = ""
        Dim sComment5 As String = ""
        Dim bY2K_OK As Boolean
        Dim iFlags As Integer
        Dim iCodePage As Integer

        sLastName = ""
        sFirstName = ""
        sID = ""
        Call GetPatientInfoFromFile(sFile, bSex, sLastName, sFirstName, dDOB, sID, sComment1, sComment2, sComment3, sComment4, sComment5, bY2K_OK, iFlags, iCodePage)

        sLastName = sLastName.ToUpper
        sLastNameSoll = sLastNameSoll.ToUpper
        sFirstName = sFirstName.ToUpper
        sFirstNameSoll = sFirstNameSoll.ToUpper

        CheckIdentical = False
        If sLastName = sLastNameSoll And
            sFirstName = sFirstNameSoll And
            dDOB = dDOBSoll And
            sID = sIDSoll Then CheckIdentical = True



    End Function


    ''' <summary>
    ''' Returns the template with &lt;COUNT&gt; replaced by the lowest 8-digit counter whose file
    ''' does not exist in sFolder; only the name is returned, not the folder. The template must
    ''' contain &lt;COUNT&gt;, otherwise every attempt produces the same name.
    ''' </summary>
    Public Shared Function GetFilenameThatDoesNotExist(sFolder As String, sTemplate As String) As String

        Dim i As Integer
        i = 0
        Dim sFilenameTmp As String


        ' A trailing backslash is added so the folder and the name can be joined directly.
        If Microsoft.VisualBasic.Right(sFolder, 1) <> "\" Then
            sFolder = sFolder & "\"
        End If

        sFilenameTmp = sTemplate.Replace("<COUNT>", i.ToString("D8"))
        ' The name is rebuilt before i advances, so the first pass repeats 00000000. For example,
        ' with 00000000 and 00000001 present, the loop returns the name for 00000002.
        While System.IO.File.Exists(sFolder & sFilenameTmp)
            sFilenameTmp = sTemplate.Replace("<COUNT>", i.ToString("D8"))
            i = i + 1
        End While

        Return sFilenameTmp
    End Function

    ''' <summary>
    ''' Picks a hash-based name for the patient in sFolder, which must end with a separator because
    ''' it is joined directly. It returns True, leaving sFileName on an existing file, when
    ''' CheckIdentical finds that file holds the same patient. If a candidate equals the file's own
    ''' sOriginalName, it stops and keeps that name. Otherwise it tries the first three characters
    ''' of the hash name plus GetHashNumber(0), GetHashNumber(1) and so on until a name is free.
    ''' </summary>
    Public Shared Function GetHashFileNameRename(ByRef sFileName As String,
                                                 sOriginalName As String,
                                                 sFolder As String,
                                                 sLastName As String,
                                                 sFirstName As String,
                                                 dDOB As Date,
                                                 sID As String) As Boolean

        Dim j As Integer
        Dim bIdentical As Boolean

        bIdentical = False
        j = 0

        sFileName = GetHashNameABC123(sLastName, sFirstName) & "." & GetHashExt(dDOB)
        While System.IO.File.Exists(sFolder & sFileName) And bIdentical = False
            If CheckIdentical(sFolder & sFileName, sLastName, sFirstName, dDOB, sID) = True Then
                bIdentical = True
            Else

                'fall rename
                If sOriginalName = sFileName Then Exit While

                sFileName = Microsoft.VisualBasic.Left(GetHashNameABC123(sLastName, sFirstName), 3) & GetHashNumber(j) & "." & GetHashExt(dDOB)
                j = j + 1
            End If
        End While
        Return bIdentical
    End Function


    ''' <summary>
    ''' Same search as GetHashFileNameRename, without the check for the file's own name. The first
    ''' collision retries with GetHashNumber(0); after that, j is a random value from Rnd scaled by
    ''' 1874161, so candidates are not sequential and a name can be tried more than once.
    ''' </summary>
    Public Shared Function GetHashFileName(ByRef sFileName As String,
                                           sFolder As String,
                                           sLastName As String,
                                           sFirstName As String,
                                           dDOB As Date,
                                           sID As String) As Boolean

        Dim j As Integer
        Dim bIdentical As Boolean

        bIdentical = False
        j = 0

        sFileName = GetHashNameABC123(sLastName, sFirstName) & "." & GetHashExt(dDOB)
        ' Randomize seeds Rnd from the system timer, so the retry sequence differs between runs.
        Microsoft.VisualBasic.Randomize()
        While System.IO.File.Exists(sFolder & sFileName) And bIdentical = False
            If CheckIdentical(sFolder & sFileName, sLastName, sFirstName, dDOB, sID) = True Then
                bIdentical = True
            Else
                sFileName = Microsoft.VisualBasic.Left(GetHashNameABC123(sLastName, sFirstName), 3) & GetHashNumber(j) & "." & GetHashExt(dDOB)
                j = CInt(1874161.0F * Microsoft.VisualBasic.Rnd())
            End If
        End While
        Return bIdentical
    End Function

End Class
