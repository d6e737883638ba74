Imports System
Imports System.Configuration
Imports System.Data
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Host
Imports System.Data.SqlClient
Imports System.Web.Security

Imports System.Data.Common
Imports DotNetNuke.Framework
Imports DotNetNuke.Framework.Providers

''' <summary>
''' Groups URL building, sign-out, SQL Server access and formatting helpers. Each SQL helper gets
''' its own connection from ConnectDB and fills in {ObjectQualifier} before it runs.
''' </summary>
Public Class ConnectDB

    Private Const ProviderType As String = "data"
    ''' <summary>
    ''' Read once per instance from the "data" provider section. Each SQL helper takes the default
    ''' provider's objectQualifier attribute from it.
    ''' </summary>
    Private _providerConfiguration As ProviderConfiguration = ProviderConfiguration.GetProviderConfiguration(ProviderType)
    ''' <summary>
    ''' Recomputed at the start of every SQL helper, so it holds only the value from the latest
    ''' call.
    ''' </summary>
    Private _objectQualifier As String


    Public Function NewNavigateURL(ByVal ItemName As String, ByVal ItemValue As String) As String
        ' Adds a single name=value pair after a "?" with no encoding. For "id" and "5" the result
        ' is the current page URL followed by "?id=5".
        NewNavigateURL = (DotNetNuke.Common.Globals.NavigateURL() + "?" + ItemName + "=" + ItemValue)
    End Function

    Public Function NewLoginURL(ByVal ReturnURL As String) As String
        Dim LoginURL As String = ""
        ' Keeps the current page URL up to and including its last "/" and puts Login.aspx there,
        ' so ".../tabid/36/Default.aspx" becomes ".../tabid/36/Login.aspx".
        LoginURL = Left(DotNetNuke.Common.Globals.NavigateURL(), InStrRev(DotNetNuke.Common.Globals.NavigateURL(), "/")) + "Login.aspx"
        ' ReturnURL is appended as given, without encoding.
        NewLoginURL = LoginURL + "?ReturnURL=" + ReturnURL
    End Function

    Public Sub signout()
        System.Web.Security.FormsAuthentication.SignOut()
    End Sub

    Public Function ConnectDB() As SqlConnection
        Dim strDSN As String
        ' In VB a string compared with Nothing is equal when it is empty, so a missing or empty
        ' SiteSqlServer setting both fall back to the DotNetNuke setting.
        strDSN = ConfigurationManager.AppSettings("SiteSqlServer")
        If strDSN = Nothing Then
            strDSN = ConfigurationManager.AppSettings("DotNetNuke")
        End If
        ' The connection is returned unopened, and callers open and close it themselves.
        ConnectDB = New SqlConnection(strDSN)

    End Function

    Public Function SQLdataset(ByVal SQL As String) As DataSet

        Dim MyConnection As SqlConnection = ConnectDB()
        Dim MyCommand As SqlCommand

        Dim objProvider As Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), Provider)
        _objectQualifier = objProvider.Attributes("objectQualifier")
        ' Adds a trailing underscore to a non-empty qualifier, so "dnn" becomes "dnn_" and
        ' "{ObjectQualifier}Users" turns into "dnn_Users". An empty qualifier leaves table names
        ' unprefixed.
        If _objectQualifier <> "" And _objectQualifier.EndsWith("_") = False Then
            _objectQualifier += "_"
        End If

        ' Only the exact placeholder text is replaced and the rest of the SQL runs as given, so
        ' callers must quote literal values themselves, as HTMLEncode does for apostrophes.
        SQL = SQL.Replace("{ObjectQualifier}", _objectQualifier)

        MyCommand = New SqlCommand(SQL, MyConnection)
        MyConnection.Open()
        Dim DataAdapter As SqlDataAdapter = New SqlDataAdapter
        DataAdapter.SelectCommand = MyCommand
        Dim DSPageData As New DataSet
        Try
            ' The table in the returned DataSet is named "Data". The Finally closes the connection
            ' even when the fill throws.
            DataAdapter.Fill(DSPageData, "Data")
        Finally
            MyConnection.Close()
        End Try
        Return DSPageData
    End Function

    Public Function ymd(ByVal DateToConvert As Date) As String
        Dim DateTimeFormat As String
        DateTimeFormat = ConfigurationManager.AppSettings("DateTimeFormat")
        If DateTimeFormat = "" Then
            ' The fallback gives year/month/day followed by a 12-hour clock with an AM/PM
            ' designator.
            DateTimeFormat = "yyyy/MM/dd hh:mm:ss tt"
        End If
        ymd = DateToConvert.ToString(DateTimeFormat)
    End Function

    Public Sub SQLExecute(ByVal SQL As String)

        Dim MyConnection As SqlConnection
        Dim MyCommand As SqlCommand

        Dim objProvider As Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), Provider)
        _objectQualifier = objProvider.Attributes("objectQualifier")
        If _objectQualifier <> "" And _objectQualifier.EndsWith("_") = False Then
            _objectQualifier += "_"
        End If

        SQL = SQL.Replace("{ObjectQualifier}", _objectQualifier)

        MyConnection = ConnectDB()
        MyCommand = New SqlCommand(SQL, MyConnection)
        MyConnection.Open()
        Try
            ' The row count that ExecuteNonQuery returns is discarded.
            MyCommand.ExecuteNonQuery()
        Finally
            MyConnection.Close()
        End Try

    End Sub

    Public Function SQLDataReader1(ByVal SQL As String) As SqlDataReader

        Dim MyConnection As SqlConnection
        Dim MyCommand As SqlCommand

        Dim objProvider As Provider = CType(_providerConfiguration.Providers(_providerConfiguration.DefaultProvider), Provider)
        _objectQualifier = objProvider.Attributes("objectQualifier")
        If _objectQualifier <> "" And _objectQualifier.EndsWith("_") = False Then
            _objectQualifier += "_"
        End If

        SQL = SQL.Replace("{ObjectQualifier}", _objectQualifier)

        MyConnection = ConnectDB()
        MyCommand = New SqlCommand(SQL, MyConnection)
        MyConnection.Open()
        Dim MyDataReader As SqlDataReader
        ' CloseConnection ties the connection to the reader. The caller must close the returned
        ' reader, and closing it also closes the connection.
        MyDataReader = MyCommand.ExecuteReader(CommandBehavior.CloseConnection)

        Return MyDataReader

    End Function

    Public Function HTMLEncode(ByVal Value As String) As String
        ' Doubles each apostrophe for use inside a SQL string literal, so "it's" becomes "it''s".
        ' It changes no HTML characters.
        HTMLEncode = Replace(Value, "'", "''")
    End Function

    ''' <summary>
    ''' Puts the host's HostCurrency setting and a space before the number, rounded to Roundto
    ''' decimals. With the default of 2, 1234.5 gives the currency text, a space, then 1,234.50
    ''' under a culture that groups thousands with commas.
    ''' </summary>
    Public Function formatcurrency(ByVal Value As Double, Optional ByVal Roundto As Integer = 2) As String
        'Return currency value formatted to roundto places.
        formatcurrency = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("HostCurrency")) + " " + FormatNumber(Value, Roundto)
    End Function

    Public Function GetSharedResources() As String
        ' Built from the application path, so the path is right whether the site sits at the root
        ' or in a virtual directory.
        GetSharedResources = DotNetNuke.Common.Globals.ApplicationPath.ToString & "/DesktopModules/DNNAuction/App_LocalResources/SharedResources.resx"
    End Function

End Class
