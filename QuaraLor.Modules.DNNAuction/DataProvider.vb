Imports System
Imports System.Data
Imports DotNetNuke
Imports DotNetNuke.Framework


''' <summary>
''' Abstract base for auction data access. The shared Instance returns one object, created when the
''' type loads and shared by every caller.
''' </summary>
Public MustInherit Class DataProvider

#Region " Shared/Static Methods "

    ' singleton reference to the instantiated object 
    Private Shared objProvider As DataProvider = Nothing

    ' constructor
    Shared Sub New()
        ' Runs once, before the first use of Instance, so the provider object exists by the time
        ' any caller asks for it.
        CreateProvider()
    End Sub

    ' dynamically create provider
    Private Shared Sub CreateProvider()
        ' CType throws if the created object is not a DataProvider.
        objProvider = CType(Framework.Reflection.CreateObject("data", "YourCompany.Modules.DNNAuction", ""), DataProvider)
    End Sub

    ' return the provider
    Public Shared Shadows Function Instance() As DataProvider
        Return objProvider
    End Function

#End Region

#Region " Abstract methods "

    ''' <summary>
    ''' Each lookup is scoped by ModuleId, and single-item operations also by ItemId.
    ''' </summary>
    Public MustOverride Function GetDNNAuctions(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Function GetDNNAuction(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader
    Public MustOverride Sub AddDNNAuction(ByVal ModuleId As Integer, ByVal Content As String, ByVal UserId As Integer)
    Public MustOverride Sub UpdateDNNAuction(ByVal ModuleId As Integer, ByVal ItemId As Integer, ByVal Content As String, ByVal UserId As Integer)
    Public MustOverride Sub DeleteDNNAuction(ByVal ModuleId As Integer, ByVal ItemId As Integer)

#End Region

End Class
