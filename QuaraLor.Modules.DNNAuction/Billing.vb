Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Web
Imports System.Text.RegularExpressions

Imports QuaraLor.Modules.DNNAuction.zForums
Imports System.Web.UI.Page
Imports MessagingInterfaceMI

Public Class Billing
	Dim context As HttpContext = HttpContext.Current
    ''' <summary>
    ''' Returns the reader still open. Only users that also have an AAPUsers row appear, because the
    ''' join is made in the WHERE clause.
    ''' </summary>
    Public Function getusers(ByVal SortBy As String) As SqlDataReader
        Dim oReader As SqlDataReader
        Dim SQL As String
        SQL = "Select {ObjectQualifier}Users.*,Balance from {ObjectQualifier}Users,AAPUsers where {ObjectQualifier}Users.UserID=AAPUsers.UserID "
        If SortBy <> "" Then
            ' Removes every character other than letters, digits, underscore, whitespace, commas
            ' and periods before appending, so "Balance desc;" becomes "Balance desc".
            SortBy = Regex.Replace(SortBy, "[^\w\s,\.]", "")
            SQL = SQL & " order by " & SortBy
        End If
        Dim Conn As New ConnectDB
        oReader = Conn.SQLDataReader1(SQL)
        Return oReader
    End Function
    Public Function getledger(ByVal UserID As String, Optional ByVal SortBy As String = "") As DataSet
        Dim oReader As DataSet
        Dim SQL As String
        ' Val keeps the leading number, so "42abc" becomes "42" and text with no leading digits
        ' becomes "0".
        UserID = CStr(Val(UserID))
        SQL = "Select * from AAPLedgers where UserID=" & UserID
        If SortBy <> "" Then SQL = SQL & " order by " & Regex.Replace(SortBy, "[^\w\s,\.]", "")
        Dim Conn As New ConnectDB
        oReader = Conn.SQLdataset(SQL)
        Return oReader
    End Function
    ''' <summary>
    ''' Loads Billing.htm once, sends one mail per user whose Balance is above zero, and always
    ''' returns an empty string.
    ''' </summary>
    Public Function SendPaymentNotice() As String
        Dim oReader As SqlDataReader
        Dim SQL As String
        SQL = "Select {ObjectQualifier}Users.*,Balance from {ObjectQualifier}Users,AAPUsers where {ObjectQualifier}Users.UserID=AAPUsers.UserID and Balance>0"
        Dim Conn As New ConnectDB
        oReader = Conn.SQLDataReader1(SQL)
        Dim oHTML As New HTMLEmail
        Dim SiteURL As String = oHTML.GetSiteURL()
        oHTML.loademailformat("Billing.htm")
        Do While oReader.Read
                ' Resets the working copy to the template so that values filled in for the
                ' previous user do not carry over.
                oHTML.newHTML()
                oHTML.Email = oReader("Email")
                oHTML.SendTo = oReader("FirstName") & oReader("LastName")
                oHTML.replacehtml("firstname", HttpUtility.HtmlEncode(CStr(oReader("FirstName"))))
                oHTML.replacehtml("lastname", HttpUtility.HtmlEncode(CStr(oReader("LastName"))))
                ' FormatCurrency follows the current culture; for example, 12.5 gives "$12.50"
                ' under en-US.
                oHTML.replacehtml("balance", FormatCurrency(oReader("balance")))
                oHTML.replacehtml("userid", oReader("userid"))
                oHTML.send()
        Loop
        oReader.Close()
        Return ""
    End Function
End Class
