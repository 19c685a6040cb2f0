Public Class FirstStart

   ''' <summary>
   ''' Create the database entries with the default data
   ''' </summary>
   Private Sub FirstStart_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

      ' Lets the dialog paint its text and bar before the database build blocks the UI thread.
      Application.DoEvents()
      Cursor = Cursors.WaitCursor
      TempPat.GenerateDatabaseFromFiles(ProgressBar_Status, Me)
      Application.DoEvents()
      Cursor = Cursors.Arrow
      ' Closes on its own once the build returns, since the dialog has no control box.
      Me.Close()

   End Sub

   ''' <summary>
   ''' Set the texts
   ''' </summary>
   Private Sub FirstStart_Load(sender As Object, e As EventArgs) Handles MyBase.Load

      Me.Text = Language.T(3402, "Welcome")
      Label_Info.Text =  Language.T(3400, "Within the first start of the software the database has to be initialised. Depending on the already existing patientdata, this process may take some minutes.")

   End Sub

End Class
