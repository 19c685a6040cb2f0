' Turns raw result buffers from two vision tests into display text. Each shared function reads
' fixed byte offsets of the buffer it is given and returns a string, with no state shared between
' calls. Labels come from Language.T with an English fallback.
Partial Public Class TempPat

    ''' <summary>
    ''' Bytes 101–104 pick the left label and 105–108 the right one. Later checks override earlier
    ''' ones, so if bytes 102 and 104 are both 1 the left part is "1:2". The buffer needs at least
    ''' 109 bytes or indexing throws.
    ''' </summary>
    Public Shared Function MesoGetResult(ByVal bBuffer() As Byte) As String
        Dim l, r As String
        Dim Result = ""

        ' Kept when no flag in a group equals exactly 1; any other value counts as unset.
        l = Language.T(21605, "not passed")
        r = Language.T(21605, "not passed")
        If bBuffer(101) = 1 Then l = "1:23"
        If bBuffer(102) = 1 Then l = "1:5"
        If bBuffer(103) = 1 Then l = "1:2.7"
        If bBuffer(104) = 1 Then l = "1:2"
        If bBuffer(105) = 1 Then r = "1:23"
        If bBuffer(106) = 1 Then r = "1:5"
        If bBuffer(107) = 1 Then r = "1:2.7"
        If bBuffer(108) = 1 Then r = "1:2"
        Result = l & " / " & r

        Return Result
    End Function


    ''' <summary>
    ''' Builds up to three acuity rows (R/L/B) and then optional Ishihara, Stereo and Phorie lines
    ''' from bytes 68–79, so the buffer needs at least 80 bytes.
    ''' </summary>
    Public Shared Function Bino2GetResult(ByVal bBuffer() As Byte) As String
        Dim sP As Integer
        Dim x As Integer
        Dim Result = ""

        ' The three rows interleave with stride 3: this row uses 70, 73 and 76. A row whose bytes
        ' sum to zero is left out.
        x = bBuffer(70)
        x += bBuffer(73)
        x += bBuffer(76)
        If x > 0 Then
            ' The header is added only before the first row that is printed.
            If Result = "" Then Result = Language.T(21600, "Visus R/L/B (Distance)") & ": " & vbNewLine
            sP = 70
            Do
                ' Codes 1–3 print fixed "<" thresholds. Higher codes are hundredths, so 80 prints
                ' "0.80" with the current culture's decimal separator.
                Select Case bBuffer(sP)
                    Case 0 : Result &= "---"
                    Case 1 : Result &= "<" & Format(0.2, "##0.00")
                    Case 2 : Result &= "<" & Format(0.32, "##0.00")
                    Case 3 : Result &= "<" & Format(0.5, "##0.00")
                    Case Else : Result &= Format(bBuffer(sP) * 0.01, "##0.00")
                End Select
                ' Adds the slash between entries but not after the last one.
                If sP <> 76 Then Result &= "/"
                sP += 3
            Loop While sP <= 76
            Result &= " " & "(" & Language.T(21601, "far") & ")" & " " & vbNewLine
        End If

        x = bBuffer(69)
        x += bBuffer(72)
        x += bBuffer(75)
        If x > 0 Then
            If Result = "" Then Result = Language.T(21600, "Visus R/L/B (Distance)") & ": " & vbNewLine
            sP = 69
            Do
                Select Case bBuffer(sP)
                    Case 0 : Result &= "---"
                    Case 1 : Result &= "<" & Format(0.2, "##0.00")
                    Case 2 : Result &= "<" & Format(0.32, "##0.00")
                    Case 3 : Result &= "<" & Format(0.5, "##0.00")
                    Case Else : Result &= Format(bBuffer(sP) * 0.01, "##0.00")
                End Select
                If sP <> 75 Then Result &= "/"
                sP += 3
            Loop While sP <= 75
            Result &= " " & "(" & Format(0.55, "##0.00") & "m)" & " " & vbNewLine
        End If

        x = bBuffer(68)
        x += bBuffer(71)
        x += bBuffer(74)
        If x > 0 Then
            If Result = "" Then Result = Language.T(21600, "Visus R/L/B (Distance)") & ": " & vbNewLine
            sP = 68
            Do
                Select Case bBuffer(sP)
                    Case 0 : Result &= "---"
                    Case 1 : Result &= "<" & Format(0.2, "##0.00")
                    Case 2 : Result &= "<" & Format(0.32, "##0.00")
                    Case 3 : Result &= "<" & Format(0.5, "##0.00")
                    Case Else : Result &= Format(bBuffer(sP) * 0.01, "##0.00")
                End Select
                If sP <> 74 Then Result &= "/"
                sP += 3
            Loop While sP <= 74
            Result &= " " & "(" & Format(0.33, "##0.00") & "m)" & " " & vbNewLine
        End If

        ' Unlisted codes add nothing. The pass and fail codes differ per test: 1/2 here, 6/5 for
        ' Stereo and 3/4 for Phorie.
        Select Case bBuffer(77)
            Case 1 : Result &= vbNewLine & "Ishihara: " & Language.T(21606, "passed") & vbNewLine
            Case 2 : Result &= vbNewLine & "Ishihara: " & Language.T(21605, "not passed") & vbNewLine
        End Select

        Select Case bBuffer(78)
            Case 6 : Result &= vbNewLine & "Stereo: " & Language.T(21606, "passed") & vbNewLine
            Case 5 : Result &= vbNewLine & "Stereo: " & Language.T(21605, "not passed") & vbNewLine
        End Select

        Select Case bBuffer(79)
            Case 3 : Result &= vbNewLine & "Phorie: " & Language.T(21606, "passed") & vbNewLine
            Case 4 : Result &= vbNewLine & "Phorie: " & Language.T(21605, "not passed") & vbNewLine
        End Select

        Return Result
    End Function

End Class
