' Finds patients in DataGridView_Patients by scanning its rows from the top and stopping at the
' first hit. One method selects the row with a given InternalID and scrolls to it. The other
' returns the index of a patient whose last name, first name (both case-insensitive) and date of
' birth match, and it first requires the ExternalID to match as well.
Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

#Region "PatientFoundorNot"

    Private Sub SelectPatientWithInternalID(ByVal iInternalID As Integer)

        ' If no row matches, the current selection and scroll position stay unchanged.
        For i As Integer = 0 To DataGridView_Patients.Rows.Count - 1
            If DataGridView_Patients.Rows(i).Cells("InternalID").Value = iInternalID Then
                DataGridView_Patients.ClearSelection()
                DataGridView_Patients.Rows(i).Selected = True
                DataGridView_Patients.FirstDisplayedScrollingRowIndex = i
                Exit Sub
            End If
        Next i
    End Sub
    Private Function SearchPatientFromDataGridView(ByVal patient As DefaultPat) As Integer

        Dim iIndex As Integer = -1

        'check for id
        For e As Integer = 0 To DataGridView_Patients.Rows.Count - 1
            If DataGridView_Patients.Rows(e).Cells("LastName").Value.ToString.ToUpper = patient.sLastname.ToUpper AndAlso DataGridView_Patients.Rows(e).Cells("FirstName").Value.ToString.ToUpper = patient.sFirstname.ToUpper AndAlso DataGridView_Patients.Rows(e).Cells("DateOfBirth").Value = patient.dDOB Then
                Dim iDBID = DataGridView_Patients.Rows(e).Cells("ExternalID").Value
                ' ExternalID is compared as uppercase text, so "ab1" matches "AB1".
                If iDBID.ToString.ToUpper = patient.sID.ToUpper Then
                    iIndex = e
                    Exit For
                End If
            End If
        Next

        ' This fallback runs only when boolDefaultPatUsePatID is not True and the ID pass found
        ' nothing. It then accepts the first row matching name and birth date, whatever its
        ' ExternalID.
        If Not GLB_Settings.boolDefaultPatUsePatID = True And iIndex = -1 Then
            For b As Integer = 0 To DataGridView_Patients.Rows.Count - 1
                If DataGridView_Patients.Rows(b).Cells("LastName").Value.ToString.ToUpper = patient.sLastname.ToUpper AndAlso DataGridView_Patients.Rows(b).Cells("FirstName").Value.ToString.ToUpper = patient.sFirstname.ToUpper AndAlso DataGridView_Patients.Rows(b).Cells("DateOfBirth").Value = patient.dDOB Then
                    iIndex = b
                    Exit For
                End If
            Next
        End If

        ' A result of -1 means no row matched.
        Return iIndex
    End Function

#End Region

End Class
