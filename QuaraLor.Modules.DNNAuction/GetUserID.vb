Imports System
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke.Entities.Users

Public Class GetUserID

    Public Function GetUserID() As String

        ' Reads the user for the current request and returns its numeric UserID as text through
        ' CStr.
        GetUserID = CStr(DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo().UserID)

    End Function


End Class
