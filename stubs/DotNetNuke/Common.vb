' Stands in for DotNetNuke: Globals, Null, host settings, provider configuration, Reflection and
' PortalSettings, read from the site's web.config appSettings. Not DotNetNuke's code.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Web

Namespace DotNetNuke.Common
    Public Module Globals
        Public Const TabId As Integer = 1

        ''' <summary>"" for a site at the root, else the virtual folder, without a trailing slash.</summary>
        Public ReadOnly Property ApplicationPath() As String
            Get
                Dim Path As String = If(HttpRuntime.AppDomainAppVirtualPath, "/")
                Return Path.TrimEnd("/"c)
            End Get
        End Property

        ''' <summary>
        ''' Always points at tab 1, whereas DotNetNuke's NavigateURL() gives the URL of the current
        ''' tab.
        ''' </summary>
        Public Function NavigateURL() As String
            Return ApplicationPath & "/tabid/" & TabId & "/Default.aspx"
        End Function

        Public Function HTTPPOSTEncode(ByVal strPost As String) As String
            Return HttpUtility.UrlEncode(strPost)
        End Function
    End Module
End Namespace

Namespace DotNetNuke.Common.Utilities
    Public Class Null
        Public Shared ReadOnly Property NullString() As String
            Get
                Return ""
            End Get
        End Property
    End Class
End Namespace

Namespace DotNetNuke.Entities.Host
    Public Class Host
        ''' <summary>The host settings: every appSettings entry of web.config.</summary>
        Public Shared Function GetHostSettingsDictionary() As Dictionary(Of String, String)
            Dim Dict As New Dictionary(Of String, String)
            For Each Key As String In ConfigurationManager.AppSettings.Keys
                Dict(Key) = ConfigurationManager.AppSettings(Key)
            Next
            Return Dict
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Entities.Portals
    Public Class PortalSettings
        Public ReadOnly Property PortalId() As Integer
            Get
                ' Always 0 in this stub, whereas DotNetNuke gives the id of the current portal.
                Return 0
            End Get
        End Property

        Public ReadOnly Property PortalName() As String
            Get
                Return ConfigurationManager.AppSettings("PortalName")
            End Get
        End Property

        Public ReadOnly Property Email() As String
            Get
                Return ConfigurationManager.AppSettings("PortalEmail")
            End Get
        End Property
    End Class

    Public Class PortalController
    End Class
End Namespace

Namespace DotNetNuke.Security.Roles
    Public Class RoleController
    End Class
End Namespace

Namespace DotNetNuke.Framework.Providers
    Public Class Provider
        Private ReadOnly _Name As String
        Private ReadOnly _Attributes As New NameValueCollection

        Public Sub New(ByVal Name As String, ByVal Attributes As NameValueCollection)
            _Name = Name
            _Attributes = Attributes
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Attributes() As NameValueCollection
            Get
                Return _Attributes
            End Get
        End Property
    End Class

    ''' <summary>One provider of a type ("data"): its attributes are the appSettings named
    ''' {type}.{attribute}, with objectQualifier also read plain.</summary>
    Public Class ProviderConfiguration
        Private ReadOnly _Providers As New Hashtable
        Private ReadOnly _DefaultProvider As String

        Public Shared Function GetProviderConfiguration(ByVal strProvider As String) As ProviderConfiguration
            Return New ProviderConfiguration(strProvider)
        End Function

        Private Sub New(ByVal ProviderType As String)
            _DefaultProvider = If(ConfigurationManager.AppSettings(ProviderType & ".defaultProvider"), "SqlDataProvider")
            Dim Attributes As New NameValueCollection
            Attributes("objectQualifier") = If(ConfigurationManager.AppSettings("objectQualifier"), "")
            _Providers(_DefaultProvider) = New Provider(_DefaultProvider, Attributes)
        End Sub

        Public ReadOnly Property DefaultProvider() As String
            Get
                Return _DefaultProvider
            End Get
        End Property

        Public ReadOnly Property Providers() As Hashtable
            Get
                Return _Providers
            End Get
        End Property
    End Class
End Namespace

Namespace DotNetNuke.Framework
    Public Class Reflection
        ''' <summary>Makes the default provider of a type: {Namespace}.{DefaultProvider} from a loaded
        ''' assembly, or Nothing when no such class is there.</summary>
        Public Shared Function CreateObject(ByVal ObjectProviderType As String, ByVal ObjectNamespace As String, ByVal ObjectAssemblyName As String) As Object
            ' ObjectAssemblyName is ignored here, and every loaded assembly is searched
            ' case-insensitively for the type name, whereas DotNetNuke loads the type from the
            ' named assembly.
            Dim TypeName As String = ObjectNamespace & "." & Providers.ProviderConfiguration.GetProviderConfiguration(ObjectProviderType).DefaultProvider
            For Each Asm As System.Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim T As Type = Asm.GetType(TypeName, False, True)
                If T IsNot Nothing Then Return Activator.CreateInstance(T)
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>The base of a DNN page that is not a module control.</summary>
    Public Class PageBase
        Inherits System.Web.UI.Page

        Public ReadOnly Property PortalSettings() As Entities.Portals.PortalSettings
            Get
                Return New Entities.Portals.PortalSettings
            End Get
        End Property
    End Class
End Namespace

Namespace ASP
    ''' <summary>The class ASP.NET makes from a site's Global.asax.</summary>
    Public Class global_asax
        Inherits HttpApplication
    End Class
End Namespace
