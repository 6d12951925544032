Imports System.Configuration
Imports System.Web

''' <summary>Settings and context of the running module.</summary>
Public Module modSystem

    Public ReadOnly Property ConnStr As String
        Get
            Return NZStr(ConfigurationManager.AppSettings("iContact_ConnStr"))
        End Get
    End Property

    ''' <summary>The folder of the text logs: AppSettings("LogDir"), else App_Data/Logs of the site.</summary>
    Public ReadOnly Property LogDir As String
        Get
            Dim Dir As String = NZStr(ConfigurationManager.AppSettings("LogDir"))
            If Dir = "" Then Dir = IO.Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data", "Logs")
            Return Dir
        End Get
    End Property

    ''' <summary>The login id of the signed-in user (the portal's sign-in), 0 when nobody is signed in.</summary>
    Public Function GetCurrentLoginID() As Integer
        Return IGWebAppSecure.Main.GetCurrentLoginID()
    End Function

    ''' <summary>
    ''' Strings.Format under the module's own name: files that import the CrystalOutputFormat enum
    ''' would otherwise bind Format to System.Enum.Format.
    ''' </summary>
    Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
        Return Strings.Format(Expression, Style)
    End Function

End Module
