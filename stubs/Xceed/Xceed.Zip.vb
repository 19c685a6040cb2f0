' Stand-in for the licensed Xceed.Zip component (Licenser, QuickZip).
' No licence key is accepted by this stand-in, so every Zip and Unzip call
' throws a licence error; there is no zip logic here.
Imports System.ComponentModel

Namespace Global.Xceed.Zip

    Public NotInheritable Class Licenser
        Private Shared s_sLicenseKey As String = ""

        ' Stored only; no key unlocks this stand-in.
        Public Shared Property LicenseKey As String
            Get
                Return s_sLicenseKey
            End Get
            Set(value As String)
                s_sLicenseKey = value
            End Set
        End Property

        Friend Shared Function NotLicensed(sOperation As String) As Exception
            Return New LicenseException(GetType(QuickZip), Nothing,
                "The Xceed Zip component is not licensed: " & sOperation & " is not available (no valid licence key).")
        End Function
    End Class

    Public NotInheritable Class QuickZip

        Private Sub New()
        End Sub

        ' Called as Zip(zipFile, True, False, False, files) with a String() or single names.
        Public Shared Sub Zip(sZipFileName As String, boolOverwrite As Boolean, boolRecursive As Boolean,
                              boolPreservePaths As Boolean, ParamArray sFilesToZip As String())
            Throw Licenser.NotLicensed("Zip")
        End Sub

        ' Called as Unzip(zipFile, destinationFolder, "*.u12").
        Public Shared Sub Unzip(sZipFileName As String, sDestinationFolder As String,
                                ParamArray sFilesToUnzip As String())
            Throw Licenser.NotLicensed("Unzip")
        End Sub

    End Class

End Namespace
