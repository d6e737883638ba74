' Stands in for DotNetNuke: the module base classes, module actions and security levels the
' module's controls use. Not DotNetNuke's code: written from what the module calls.
Imports System.Collections
Imports System.Web
Imports System.Web.UI

Namespace DotNetNuke.Security
    Public Enum SecurityAccessLevel
        ControlPanel = -3
        SkinObject = -2
        Anonymous = -1
        View = 0
        Edit = 1
        Admin = 2
        Host = 3
    End Enum
End Namespace

Namespace DotNetNuke.Entities.Modules.Actions
    Public Class ModuleActionType
        Public Const AddContent As String = "AddContent.Action"
    End Class

    Public Class ModuleAction
        Public ID As Integer
        Public Title As String
        Public CommandName As String
        Public Url As String
        Public Visible As Boolean
    End Class

    Public Class ModuleActionCollection
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As ModuleAction
            Get
                Return CType(List(index), ModuleAction)
            End Get
        End Property

        Public Function Add(ByVal ID As Integer, ByVal Title As String, ByVal CmdName As String, ByVal CmdArg As String, ByVal Icon As String, ByVal Url As String, ByVal UseActionEvent As Boolean, ByVal Secure As DotNetNuke.Security.SecurityAccessLevel, ByVal Visible As Boolean, ByVal NewWindow As Boolean) As ModuleAction
            ' Only ID, Title, CmdName, Url and Visible are kept. CmdArg, Icon, UseActionEvent,
            ' Secure and NewWindow are dropped, whereas DotNetNuke's ModuleAction carries them
            ' all.
            Dim Action As New ModuleAction With {.ID = ID, .Title = Title, .CommandName = CmdName, .Url = Url, .Visible = Visible}
            List.Add(Action)
            Return Action
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Modules
    Public Interface IActionable
        ReadOnly Property ModuleActions() As Actions.ModuleActionCollection
    End Interface

    Public Class ModuleController
    End Class

    ''' <summary>The base of every module control; also made with New outside any page.</summary>
    Public Class PortalModuleBase
        Inherits UserControl

        Private _ModuleId As Integer = -1
        Private _Settings As New Hashtable
        Private _Actions As New Actions.ModuleActionCollection
        Private _NextActionID As Integer = 0

        ''' <summary>Set by the host page; a control made with New takes it from the request.</summary>
        Public Property ModuleId() As Integer
            Get
                ' When nothing has set the id, it falls back to the request's mid, or to 1 when
                ' mid is missing or not a number.
                If _ModuleId = -1 Then
                    Dim mid As Integer
                    If HttpContext.Current IsNot Nothing AndAlso Integer.TryParse(HttpContext.Current.Request.Params("mid"), mid) Then Return mid
                    Return 1
                End If
                Return _ModuleId
            End Get
            Set(ByVal value As Integer)
                _ModuleId = value
            End Set
        End Property

        Public ReadOnly Property TabId() As Integer
            Get
                Return Common.Globals.TabId
            End Get
        End Property

        Public ReadOnly Property PortalId() As Integer
            Get
                Return PortalSettings.PortalId
            End Get
        End Property

        Public ReadOnly Property PortalSettings() As Portals.PortalSettings
            Get
                Return New Portals.PortalSettings
            End Get
        End Property

        Public ReadOnly Property UserInfo() As Users.UserInfo
            Get
                Return Users.UserController.GetCurrentUserInfo()
            End Get
        End Property

        Public ReadOnly Property UserId() As Integer
            Get
                Return UserInfo.UserID
            End Get
        End Property

        Public Property Settings() As Hashtable
            Get
                Return _Settings
            End Get
            Set(ByVal value As Hashtable)
                _Settings = value
            End Set
        End Property

        Public ReadOnly Property Actions() As Actions.ModuleActionCollection
            Get
                Return _Actions
            End Get
        End Property

        ''' <summary>DesktopModules/DNNAuction/App_LocalResources/{this control's file name}.</summary>
        Public ReadOnly Property LocalResourceFile() As String
            Get
                Dim FileName As String = IO.Path.GetFileName(If(AppRelativeVirtualPath, ""))
                Return "DesktopModules/DNNAuction/App_LocalResources/" & FileName
            End Get
        End Property

        Public Function GetNextActionID() As Integer
            _NextActionID += 1
            Return _NextActionID
        End Function

        Public Function EditUrl() As String
            Return EditUrl("", "", "Edit")
        End Function

        Public Function EditUrl(ByVal ControlKey As String) As String
            Return EditUrl("", "", ControlKey)
        End Function

        Public Function EditUrl(ByVal KeyName As String, ByVal KeyValue As String) As String
            Return EditUrl(KeyName, KeyValue, "Edit")
        End Function

        ''' <summary>/tabid/1/ctl/{ctl or Edit}/mid/{ModuleId}/{key}/{value}/Default.aspx</summary>
        Public Function EditUrl(ByVal KeyName As String, ByVal KeyValue As String, ByVal ControlKey As String) As String
            If String.IsNullOrEmpty(ControlKey) Then ControlKey = "Edit"
            Dim Url As String = Common.Globals.ApplicationPath & "/tabid/" & TabId & "/ctl/" & ControlKey & "/mid/" & ModuleId & "/"
            If Not String.IsNullOrEmpty(KeyValue) Then Url &= KeyName & "/" & KeyValue & "/"
            Return Url & "Default.aspx"
        End Function
    End Class

    Public Class ModuleSettingsBase
        Inherits PortalModuleBase

        Public Overridable Sub LoadSettings()
        End Sub

        Public Overridable Sub UpdateSettings()
        End Sub
    End Class
End Namespace
