#Region "Imports"

Imports System

#End Region
Public Class License
    Public Function IsValid(ByVal LicensedTo As String, ByVal LicenseKey As String) As Boolean
        If LicenseKey <> Nothing Then
            ' VB treats an empty string as equal to Nothing, so an empty key also returns False.
            ' Otherwise the decoded key must match LicensedTo exactly, including case.
            Return decrypt(LicenseKey) = LicensedTo
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds one output character per key character. A Nothing or empty key returns an empty
    ''' string.
    ''' </summary>
    Public Function decrypt(ByVal LicenseKey As String) As String
        Dim i, dif As Integer
        Dim licpass As String = ""
        If LicenseKey <> Nothing Then
            licpass = ""
            Dim chars() As Char = LicenseKey.ToCharArray()
            For i = 0 To Len(LicenseKey) - 1
                dif = (AscW(chars(i).ToString) - AscW(chars(Len(LicenseKey) - i).ToString)) Mod 26
                licpass = licpass & Chr(65 + dif)
            Next i
        End If
        Return licpass
    End Function

End Class
