' Stands in for the vendor's licence verification (its licence server and key check), which can't
' be had here. It refuses every licence file, so the add-in's licence check stays in force.
Namespace Licensing
    Public Class LicenseVerifier
        Public Shared Function Verify(licenceFile As String, productCode As String) As Boolean
            Return False
        End Function
    End Class
End Namespace
