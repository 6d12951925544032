''' <summary>
''' Looks up a registration from its encrypted RID, asks a stored procedure where the registrant
''' should go, and acts on the answer. An empty answer shows an error alert and closes the window.
''' "WAIT" makes the page reload itself after a delay, through a Refresh header with a slower script
''' fallback. Any other value is treated as a server path and handed to Server.Transfer.
''' </summary>
Public Class RegStatus
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim rsData As DataTable = Nothing
            Dim intRegID As Integer
            Dim strSQL As String
            Dim strEncRID As String
            Dim rtnPassphrase As String
            Dim rtnRedirectURL As String
            Dim strMsg As String = ""

            ' A missing or non-numeric Wait becomes 0. It is passed to the procedure and reused
            ' below as the reload delay.
            Dim intWaitSeconds As Integer = NZInt(Request.QueryString("Wait"), 0)

            rtnPassphrase = "EVT" & IGWebAppSecure.Main.GetReqAppPath()
            strEncRID = modData.NZStr(Request.QueryString("RID"), "")
            ModuleLog("EncRID: " & strEncRID, SeverityLvl.DebugInfo)

            If Len(strEncRID) = 0 Then
                strEncRID = modData.NZStr(Web.HttpContext.Current.Session("EvtEncRID"), "")
                modSupport.ModuleLog("RegStatus.aspx : WARNING - no RID from QS, falling back to session variable!", modLogging.SeverityLvl.ErrorNotify)
            End If

            intRegID = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(strEncRID, rtnPassphrase), 0)
            ModuleLog("Decrypt RID: " & intRegID & ", EncRID: " & strEncRID, SeverityLvl.DebugInfo)

            ' A failed decrypt yields 0, so the page alerts, closes itself and skips the database
            ' call.
            If intRegID <= 0 Then
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "ErrDT", "<script>alert('Err 01 - Registration record not found. Please inform the system administrator.');self.close();</script>;")
                Exit Sub
            End If

            strSQL = "DECLARE @RedirectURL nvarchar(max); " &
                "EXEC dbo.spEvt_GetRegStatusPage " & intRegID & ", " & SQLQuotes(strEncRID, modData.DBType.DBStringN) & ", " & intWaitSeconds & ", @RedirectURL OUTPUT; " & _
                "SELECT @RedirectURL AS Result"

            ModuleLog("strSQL: " & strSQL, SeverityLvl.DebugInfo)
            rtnRedirectURL = NZStr(ExecSQLScalar(strSQL), "")
            ModuleLog("spEvt_GetRegStatusPage RedirectURL:" & rtnRedirectURL, SeverityLvl.DebugInfo)

            Select Case rtnRedirectURL
                Case ""
                    ClientScript.RegisterClientScriptBlock(Me.GetType(), "ErrDT", "<script>alert('Err 02 - Registration record not found. Please inform the system administrator.');self.close();</script>;")
                    Exit Sub

                Case "WAIT"

                    ' A zero or negative wait becomes 5 seconds. For Wait=5 the header is
                    ' "5;url=..." and the script timeout is (5+2)*1000 = 7000 ms, so the script
                    ' acts only if the header refresh did not.
                    If intWaitSeconds <= 0 Then
                        intWaitSeconds = 5
                    End If

                    'Redirect to this page again
                    rtnRedirectURL = "RegStatus.aspx?RID=" & Uri.EscapeDataString(strEncRID)
                    Response.AppendHeader("Refresh", intWaitSeconds & ";url=" & rtnRedirectURL)
                    ClientScript.RegisterClientScriptBlock(Me.GetType(), "Redirect", "<script>setTimeout(""top.location.href = '" & rtnRedirectURL & "'""," & (intWaitSeconds + 2) * 1000 & ");</script>;")
                ' With preserveForm False, the target page does not get this request's query
                ' string and form collections.
                Case Else
                    'Anything else (Waitlist, Own, Cancel)
                    Server.Transfer(rtnRedirectURL, False)
            End Select

        End If
    End Sub

End Class
