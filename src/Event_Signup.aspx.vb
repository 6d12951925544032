' Web form for signing up to an event. On first load it fills its dropdowns. On save it validates
' the form, inserts the fields as a registration row tied to the query-string ID, and runs a
' signup stored procedure on the new key. When the procedure reports success, it looks up the
' recipient's email from the returned role and sends a templated notice with the event title.
' Results and errors reach the user as browser alerts and go to the log, and entering a postal
' code triggers an address lookup.
Imports iControls
Imports iContact.iContact
Public Class EventSignup
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo ErrHandler

        If Not IsPostBack Then 'Display data for id selected only when on initial site entry, Else the data on screen may get overwritten if user happens to make a change
            Dim roleid As Integer = modData.NZInt(Request.QueryString("ID"), 0)
            InitPage()
        End If
        Exit Sub
ErrHandler:
        ModuleLog("EventSignup.aspx Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotifyUrgent, False, False)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        SaveData()

    End Sub
    Private Sub InitPage()

        'Populate dropdowns
        PG_PopulateListItems(Me.Controls)

    End Sub
    Private Sub SaveData()
        On Error GoTo ErrHandler
        Me.Validate()
        If Not Me.IsValid Then Exit Sub
        Dim roleid As Integer = modData.NZInt(Request.QueryString("ID"), 0)

        ' An ID of 0, the default when the query string has none, becomes 1, so the insert always
        ' gets a nonzero event key.
        If roleid = 0 Then
            roleid = 1
        End If

        'Insert data from text fields into table
        Dim SQL As String = modData.PG_GetInsertSQL(Me.Controls, "", "tblCtcRegistration", "EventGID", modData.SQLQuotes(roleid, modData.DBType.DBStringN)) & "; SELECT SCOPE_IDENTITY();"
        ModuleLog("EventSignup.aspx Err saving SQL: " & SQL, modLogging.SeverityLvl.DebugInfo, False, False)
        If Len(SQL) > 0 Then
            ' The batch ends with SELECT SCOPE_IDENTITY(), so the scalar result is the new
            ' registration's key; a null result becomes 0, which later selects the error alert.
            Dim PrimKey As Integer = modData.NZInt(modData.ExecSQLScalar(SQL, 240, False, ""), 0)
            Dim dtextra As DataTable = Nothing
            ' The procedure reports through output parameters, and the trailing SELECT turns them
            ' into one row that ExecSQLDR loads into dtextra.
            SQL = "DECLARE @SuccessBit Bit, @Result NVARCHAR(MAX), @RoleID INT, @EventTitle NVARCHAR(MAX);EXEC spEvent_Signup " & PrimKey & ",@SuccessBit OUTPUT,@Result OUTPUT,@RoleID OUTPUT,@EventTitle OUTPUT;SELECT @SuccessBit AS SuccessBit,@Result AS Resultmsg,@RoleID AS RoleID,@EventTitle AS EventTitle;"

            ExecSQLDR(SQL, dtextra, 240, False, "")
            ' Only the first row's SuccessBit decides whether an email is sent; the save message
            ' below depends on PrimKey alone.
            If dtextra.Rows(0)("SuccessBit") = 0 Then


            Else
                Dim reciepentroleid As Integer = modData.NZInt(dtextra.Rows(0)("RoleID"), 0)
                Dim eventtile As String = modData.NZStr(dtextra.Rows(0)("EventTitle"), "")

                Dim reciepentemail As String = modData.NZStr(modData.ExecSQLScalar("SELECT Email1 FROM vwCtcPRoles WHERE RoleID=" & reciepentroleid, 240, False, ""), "")

                ' With no email found for the role, the notice goes to a fixed fallback address.
                If Len(reciepentemail) = 0 Then reciepentemail = "support@helpdesk.example"
                Dim templateFullFilepath As String = "iBiz\EventSignupSubject.txt"

                ' The subject comes from a template file processed with empty token lists, so no
                ' replacements are made.
                Dim sTemplateFileText As String = BizCubeMain.modMain.GetFileTextAndProcessTokens(templateFullFilepath, New String() {}, New String() {}, "", "", "")

                Dim strDefaultFrom As String = iContact.GetDefaultEmailSettings.DefaultFromAddress
                ' The sender is "address|name" when a default display name is set, otherwise just
                ' the address.
                If Len(Trim(iContact.GetDefaultEmailSettings.DefaultFromName)) > 0 Then strDefaultFrom &= "|" & iContact.GetDefaultEmailSettings.DefaultFromName

                ' The body template's {{EventTitle}} token is replaced with the title the
                ' procedure returned.
                SendEmailFromTemplateFile(sTemplateFileText, "iBiz\EventSignup.html", _
                                       New String() {"{{EventTitle}}"}, _
                                       New String() {eventtile}, _
                                       "", _
                                       "", _
                                       strDefaultFrom, _
                                       reciepentemail, _
                                       "", _
                                       "", _
                                       1, _
                                       "")
            End If

            'Display on screen if Save successfully or not
            If PrimKey > 0 Then
                ClientScript.RegisterClientScriptBlock(Page.GetType(), "SaveDone", "alert('" & "Save successful." & "')", True)
            Else
                ModuleLog("EventSignup.aspx Err saving SQL: " & SQL, modLogging.SeverityLvl.DebugInfo, False, False)
                ClientScript.RegisterClientScriptBlock(Page.GetType(), "SaveErr", "alert('" & "Error on save - please try again and check with your administrator if this persists." & "')", True)
            End If


        End If

        Exit Sub
ErrHandler:
        ModuleLog("EventSignup.aspx Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotifyUrgent, False, False)
        ' Any runtime error in the save path jumps here, including errors in the email steps, so
        ' this alert can appear after the row was already inserted.
        ClientScript.RegisterClientScriptBlock(Page.GetType(), "SaveErr", "alert('" & "Error on save - please try again and check with your administrator if this persists." & "')", True)
    End Sub


    Protected Sub txtpostalcode_TextChanged(sender As Object, e As EventArgs) Handles txtpostalcode.TextChanged

        Dim strCountry As String = modData.NZStr(txtcountry.Text, "")

        Dim strPostalCode As String = txtpostalcode.Text

        Impression.GetAddressFromCountryPostalCode(strCountry, strPostalCode, txtblock.Text, txtunitno.Text, txtstreet.Text, txtbuildingname.Text, "")

        ' Sets the client-side hidden change flag whenever the postal code is edited again.
        txtpostalcode.Attributes.Add("onChange", "document.getElementById('hHaveChanged').value=1;")
        txtunitno.Focus()

    End Sub
End Class
