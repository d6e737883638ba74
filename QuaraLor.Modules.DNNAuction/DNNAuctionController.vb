Imports System.Web
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Framework.Providers
Imports DotNetNuke.Services.Localization

''' <summary>
''' Declares no members, so it offers nothing for other code to call.
''' </summary>
Public Class DNNAuctionController

End Class
