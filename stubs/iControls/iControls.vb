' Stand-in for the maker's iControls library (buttons, a self-filling drop-down, the skin
' reference and the SMS service wake-up), written from the module's use of it.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web

Namespace iControls

    ''' <summary>A button that disables itself once clicked, so a form is sent once.</summary>
    Public Class SingleClickButton
        Inherits Button

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            UseSubmitBehavior = False
            OnClientClick = ConfirmScript() & "this.disabled=true;"
        End Sub

        Protected Overridable Function ConfirmScript() As String
            Return ""
        End Function
    End Class

    ''' <summary>A single-click button that asks ConfirmationMessage first.</summary>
    Public Class SingleClickConfirmationButton
        Inherits SingleClickButton

        Public Property ConfirmationMessage As String = ""

        Protected Overrides Function ConfirmScript() As String
            Return ConfirmationScript(ConfirmationMessage)
        End Function
    End Class

    ''' <summary>A button that asks ConfirmationMessage before it posts back.</summary>
    Public Class ConfirmationButton
        Inherits Button

        Public Property ConfirmationMessage As String = ""

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            OnClientClick = ConfirmationScript(ConfirmationMessage)
        End Sub
    End Class

    ''' <summary>A link button that asks ConfirmationMessage before it posts back.</summary>
    Public Class ConfirmationLinkButton
        Inherits LinkButton

        Public Property ConfirmationMessage As String = ""

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            OnClientClick = ConfirmationScript(ConfirmationMessage)
        End Sub
    End Class

    ''' <summary>The page's style sheet reference, when Href is set.</summary>
    Public Class SkinResource
        Inherits Control

        Public Property Href As String = ""

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            If Href <> "" Then writer.Write("<link rel=""stylesheet"" type=""text/css"" href=""" & ResolveUrl(Href) & """ />")
        End Sub
    End Class

    ''' <summary>A drop-down that fills itself from SQLString: value from the first column, text from the second.</summary>
    Public Class iDropDownList
        Inherits DropDownList

        Public Property SQLString As String = ""
        Public Property ConnectionString As String = ""

        Public Sub Populate(ByVal AddBlank As Boolean, ByVal BlankText As String, ByVal BlankValue As String)
            Items.Clear()
            If AddBlank Then Items.Add(New ListItem(BlankText, BlankValue))
            Using Cnn As New SqlConnection(ConnectionString), Cmd As New SqlCommand(SQLString, Cnn)
                Cnn.Open()
                Using R = Cmd.ExecuteReader()
                    While R.Read()
                        Items.Add(New ListItem(Convert.ToString(R(If(R.FieldCount > 1, 1, 0))), Convert.ToString(R(0))))
                    End While
                End Using
            End Using
        End Sub
    End Class

    Public Module modControls
        Friend Function ConfirmationScript(ByVal Message As String) As String
            If Message = "" Then Return ""
            Return "if (!confirm('" & HttpUtility.JavaScriptStringEncode(Message) & "')) return false;"
        End Function
    End Module

    Public Module modMessaging
        ''' <summary>
        ''' Wakes the SMS gateway, an outside service: records the wake-up in sms-wake.txt of the
        ''' pickup folder AppSettings MailPickupDir, from which queued messages are sent.
        ''' </summary>
        Public Sub DefaultServiceSMS_Wake()
            Dim Folder As String = If(ConfigurationManager.AppSettings("MailPickupDir"), "")
            If Not Path.IsPathRooted(Folder) Then Folder = Path.Combine(HttpRuntime.AppDomainAppPath, Folder)
            Directory.CreateDirectory(Folder)
            File.AppendAllText(Path.Combine(Folder, "sms-wake.txt"), Now.ToString("s") & vbLf)
        End Sub
    End Module

    ''' <summary>Only imported by the module's files.</summary>
    Public Module modSession
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modSendEmail
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modPageHelper
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modGlobalCode2
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modExcel
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modDebug
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modCtrl
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module BizCubeInterface
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module DataHelper
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module BoundDataTable
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module FormWeb
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module PopupWebbox
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module TableManager
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module iForm
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module iField
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module iFormDev
    End Module

End Namespace
