' Code-behind for a page that emails a group's contacts, picked by role tag, or sends a test copy
' to typed addresses. Page_Load requires a positive GroupID, and on first load it fills the
' address fields, loads any existing contact record named in the query string and binds the role
' checklist. The send handlers first work out the message URL from the knowledge-base or external
' option. They then create a new contact record with CreateContact2 and insert one
' tblCtcContactInfo row per recipient. ViewState carries CID and DCID across postbacks, and each
' send overwrites CID with the new contact's ID.
Imports IGWebAppSecure.Main
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls
Imports iKnowledgeBase
Imports iContact.iContact
Imports iControls.SingleClickConfirmationButton

Partial Class EventCourseEmail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read from the query string on every request, postbacks included, and used by every recipient
    ''' query on the page.
    ''' </summary>
    Dim GroupID As Integer
    Dim iRoleID As Integer
    ''' <summary>
    ''' Message link worked out by the send handlers just before the contact record is created.
    ''' </summary>
    Dim strURL As String

    'Required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        InitializeComponent()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        lblError.Text = ""

        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        ' Response.End stops the request here, so every later handler and query can rely on
        ' GroupID being positive.
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("Missing GroupID - cannot continue.")
            Response.End()
        End If
        ' Runs on every request, so the subject posted back on each postback is URL-decoded again.
        txtSubject.Text = Server.UrlDecode(txtSubject.Text)
        If Not IsPostBack Then
            Dim iPersonID As Integer = iContact.iContact.GetCurrentPersonID()
            Dim strSql As String = ""
            ' Picks the current person's first non-null email; it fills both the test-send and
            ' reply fields, or both stay empty when nothing is found.
            strSql = "SELECT TOP 1 isnull(Email1,Email2) FROM tblCtcRoles WHERE PersonID=" & NZInt(iPersonID, 0) & "  and isnull(Email1,Email2) is not null"
            txtTestSend.Text = IIf(Len(ExecSQLScalar(strSql)) > 0, ExecSQLScalar(strSql), "")
            txtReplyAdd.Text = IIf(Len(ExecSQLScalar(strSql)) > 0, ExecSQLScalar(strSql), "")

            ' Kept in ViewState so the contact IDs survive postbacks; LoadData reads them straight
            ' after.
            ViewState("CID") = NZInt(Request.QueryString("CID"), 0)
            ViewState("DCID") = NZInt(Request.QueryString("DCID"), 0)
            LoadData()
            Dim dt As DataTable = Nothing
            Dim strSQL1 As String = "SELECT RoleName,TagName FROM tblCtcGroupRoles WHERE GroupID=" & SQLQuotes(GroupID, DBType.DBNumeric)
            ' The checklist shows each role name and carries its tag name as the value that
            ' GetTagNames filters on.
            If ExecSQLDR(strSQL1, dt) > 0 Then
                ChkRecipient.DataSource = dt
                ChkRecipient.DataValueField = "TagName"
                ChkRecipient.DataTextField = "RoleName"
                ChkRecipient.DataBind()
            End If
            ' No item is selected yet, so the count is built with the filter GR.TagName=''.
            RepopulateTargetCount()

        End If
    End Sub

    'main code for loading information
    Private Sub LoadData()
        ' A positive DCID replaces CID, so the record to duplicate is loaded and CID equals DCID
        ' from here on.
        If NZInt(ViewState("DCID") > 0, 0) <> 0 Then ViewState("CID") = ViewState("DCID")
        If NZInt(ViewState("CID"), 0) > 0 Then
            Dim strSQL As String = ""
            strSQL = "SELECT RoleTag, FilterCond, FilterRoleTag, Subject, FromAddress, Medium, URL, Message, TargetDate, RecCount, InfoID, FileID, ReportID FROM tblCtcContact WHERE ContactID = " & ViewState("CID")
            Dim dt As New DataTable
            If ExecSQLDR(strSQL, dt) > 0 Then
                With dt.Rows(0)
                    If NZInt(.Item("InfoID"), 0) > 0 Then
                        ' After the swap above, the IDs match only when a DCID was supplied, so
                        ' only duplicates get a cloned nugget; if cloning fails, loading stops
                        ' with the error in lblError.
                        If NZInt(ViewState("DCID"), 0) = NZInt(ViewState("CID"), 0) Then
                            'Cloning the nugget if it's not the original CID
                            Dim strTerr As String = String.Empty
                            If Not KBAPI.CloneNugget(CInt(.Item("InfoID")), rtaEdit.InfoID, strTerr, lblError.Text) Then
                                Exit Sub
                            End If
                        Else
                            rtaEdit.InfoID = CInt(.Item("InfoID"))
                        End If
                    End If
                    If IsNumeric(.Item("FileID")) Then rtaEdit.FileID = CInt(.Item("FileID"))

                    ' Only a record with both a nugget and a file is treated as a knowledge-base
                    ' link; any other record loads its URL as an external link.
                    If rtaEdit.InfoID > 0 And rtaEdit.FileID > 0 Then
                        rbnKBURL.Checked = True
                        ' Resets any single-digit access flag to 0, e.g. "&extAcc=2" becomes
                        ' "&extAcc=0", so the send handlers can swap 0 for the value they need.
                        txtKBURL.Text = Regex.Replace(NZStr(.Item("URL"), ""), "&extAcc=\d", "&extAcc=0")
                    Else
                        rbnExURL.Checked = True
                        txtUrlMsg.Text = NZStr(.Item("URL"), "")
                    End If

                    txtSubject.Text = NZStr(.Item("Subject"), "")
                    Dim sFrmAdd() As String = Split(NZStr(.Item("FromAddress"), ""), "|")
                    txtReplyAdd.Text = sFrmAdd(0)
                    If sFrmAdd.Length = 2 Then txtSenderName.Text = sFrmAdd(1)


                End With
                ' Editing stays on only for duplicates; opening a plain CID shows the record
                ' read-only.
                EnableControls(NZInt(ViewState("CID"), 0) = NZInt(ViewState("DCID"), 0))
            Else
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "ErrDT", "<script>alert('Contact record not found. Please inform the system administrator.');self.close();</script>;")
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the editor and Send button rather than disabling them, and explains why in lblError.
    ''' </summary>
    Private Sub EnableControls(ByVal bEnable As Boolean)
        rtaEdit.Visible = bEnable
        btnSend.Visible = bEnable
        If Not bEnable Then
            lblError.Text = "This message cannot be edited. To changes the message," & "<br>" _
            & "please cancel and duplicate the existing message."
        End If
    End Sub


    Private Sub rtaEdit_OnFileSaved(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtaEdit.OnFileSaved
        ' Builds the file link with extAcc=0, the placeholder the send handlers later replace.
        txtKBURL.Text = "/iKB/InfoNugget/ExtFunc/FileAccess.aspx?FileID=" & rtaEdit.FileID & "&iid=" & rtaEdit.InfoID & "&vn=" & KBAPI.GetLatestVersion(rtaEdit.InfoID) & "&extAcc=0"
        rbnKBURL.Checked = True
    End Sub

    Private Sub btnTestSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTestSend.Click
        Try
            If Len(txtTestSend.Text) = 0 Then
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "mcp", "alert('Please key in a valid email address')", True)
                Exit Sub
            End If
            Dim strSql As String = ""
            Dim strUpdSql As String = ""

            Dim mtEA() As String = Split(txtTestSend.Text, ",")
            Dim multiTestSend As Integer = UBound(mtEA) + 1



            ' With the knowledge-base option off and a file attached, the nugget's latest-version
            ' files are deleted. Otherwise extAcc=0 becomes 2 when EmailEmbed is set, else 1,
            ' replacing every match and ignoring case.
            If Not rbnKBURL.Checked And rtaEdit.FileID > -1 Then
                RichTextFileDeletion(rtaEdit)
            Else
                If EmailEmbed Then
                    strURL = Replace(txtKBURL.Text, "&extAcc=0", "&extAcc=2", 1, -1, CompareMethod.Text)
                Else
                    strURL = Replace(txtKBURL.Text, "&extAcc=0", "&extAcc=1", 1, -1, CompareMethod.Text)
                End If

            End If
            ' The external link wins whenever its option is checked, whatever the branch above
            ' produced.
            If rbnExURL.Checked = True Then
                strURL = txtUrlMsg.Text
            End If
            ModuleLog(strURL, modLogging.SeverityLvl.InfoOnly, False, False)
            Dim strFromAdd As String
            'create contact and credentials


            strFromAdd = Trim(txtReplyAdd.Text) & "|" & Trim(txtSenderName.Text)

            ' The new contact's ID replaces CID, so the info rows below and any later send point
            ' at this record.
            ViewState("CID") = CreateContact2(NZStr(GetCurrentLoginID(), ""), Nothing, Nothing, Nothing, Format(Now, "d MMM yyyy HH:mm"), NZStr(strFromAdd, ""), NZStr(txtSubject.Text, ""), Nothing, "Email", NZStr(strURL, ""), Nothing, "O", Nothing, NZInt(multiTestSend, 0), Nothing, NZStr(rtaEdit.InfoID, ""), NZStr(rtaEdit.FileID, ""), Nothing, Nothing, "P", "Default")

            ' The table function splits the typed list on commas. Each address becomes a row with
            ' the current user's attendee role and status 'P'.
            strSql = "INSERT INTO tblCtcContactInfo (ContactID, RoleID, Status,ContactedVia) SELECT " & ViewState("CID") & "," & NZInt(GetRoleID(GetCurrentLoginID(), iContact.iContactPickerTextBox.PickerType.Attendee), 0) & ", 'P' , EmailAddress FROM [dbo].[fnCtc_GetMultipleEmailAddress](" & NZStr(SQLQuotes2(txtTestSend.Text), "") & ",',')"

            If NZInt(ExecSQLNonQuery(strSql), 0) > 0 Then
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "mcp", "alert('Message Sent')", True)
            End If

        Catch ex As Exception
            ModuleLog("test send clicked " & ex.Message, modLogging.SeverityLvl.DebugInfo, False, False)
            lblError.Text &= "The test message could not be sent." & "<br>"
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Follows the same URL steps as the test send, but targets every role reached through the
    ''' selected tags.
    ''' </summary>
    Protected Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click

        ModuleLog("CID :" & ViewState("CID") & "DCID :" & ViewState("DCID"), modLogging.SeverityLvl.DebugInfo, False, False)

        Dim strErr As String = ""

        If Not rbnKBURL.Checked And rtaEdit.FileID > -1 Then
            RichTextFileDeletion(rtaEdit)
        Else
            If EmailEmbed Then
                strURL = Replace(txtKBURL.Text, "&extAcc=0", "&extAcc=2", 1, -1, CompareMethod.Text)
            Else
                strURL = Replace(txtKBURL.Text, "&extAcc=0", "&extAcc=1", 1, -1, CompareMethod.Text)
            End If
        End If
        If rbnExURL.Checked = True Then
            strURL = txtUrlMsg.Text
        End If

        Dim strFromAdd As String
        'create contact and credentials

        strFromAdd = Trim(txtReplyAdd.Text) & "|" & Trim(txtSenderName.Text)

        Dim strBody As String = ""

        Dim strSql As String = ""
        Dim strUpdSql As String = ""
        Dim iCntInfoID As Integer = 0
        Dim iRecCount As Integer = 0

        'Get the record counts of the target contacts
        iRecCount = RepopulateTargetCount()
        ' Nothing is created when the selected tags reach no roles.
        If iRecCount = 0 Then
            lblError.Text &= "There are no contact in these roles." & "<br>"
            Exit Sub
        End If
        ' The count is stored negated, e.g. 12 roles give -12, until InsertContactInfo replaces it
        ' with the real row count.
        iRecCount = iRecCount * -1
        'Create the contact record
        ViewState("CID") = CreateContact2(NZStr(GetCurrentLoginID(), ""), Nothing, Nothing, Nothing, Format(Now, "d MMM yyyy HH:mm"), strFromAdd, txtSubject.Text, " ", "Email", strURL, Nothing, "O", Nothing, iRecCount, Nothing, NZStr(rtaEdit.InfoID, ""), NZStr(rtaEdit.FileID, ""), Nothing, Nothing, "P", "Default")
        'insert the contact credentials record and update that in the contact record
        InsertContactInfo()


    End Sub

    Private Sub InsertContactInfo()
        Dim strCntInfo As String = ""
        Dim strQuery As String = ""
        Dim strSql As String = GetGroupContactInfo()
        ' Rows with no email get status 'F' and those with one get 'P'; ContactedVia takes Email1,
        ' or Email2 when Email1 is null.
        Dim strCID As String = "SELECT " & ViewState("CID") & " AS ContactID, vwCtcPRoles.RoleID,(CASE WHEN LEN(COALESCE(Email1,Email2,''))=0 Then 'F' ELSE 'P' END), COALESCE(Email1,Email2) FROM vwCtcPRoles"
        strCID &= IIf(Len(strSql) > 0, " WHERE " & strSql, "")

        ' SCOPE_IDENTITY is null when nothing was inserted, so NZInt gives 0 and the count update
        ' and alert are skipped.
        strQuery = "INSERT INTO tblCtcContactInfo (ContactID, RoleID, Status,ContactedVia) " & strCID & "; SELECT SCOPE_IDENTITY() as ContactInfoID;"
        If NZInt(ExecSQLScalar(strQuery), 0) > 0 Then

            ' The stored RecCount becomes the number of rows actually inserted, which can differ
            ' from the role count shown before sending.
            Dim i As Integer = NZInt(ExecSQLScalar("SELECT COUNT(RoleID) FROM tblCtcContactInfo WHERE ContactID=" & SQLQuotes(ViewState("CID"))), 0)
            strQuery = "UPDATE tblCtcContact SET RecCount = " & SQLQuotes(i) & " WHERE ContactID = " & SQLQuotes(ViewState("CID"))
            ExecSQLNonQuery(strQuery)
            UpdateContactViaCID2(ViewState("CID"), "Email", lblError.Text)
            ClientScript.RegisterClientScriptBlock(Me.GetType(), "mcp", "alert('Your request is being processed')", True)
        End If

    End Sub

    ''' <summary>
    ''' Because Page_Load ends any request without a positive GroupID, the first branch is the one
    ''' taken on every request that reaches here.
    ''' </summary>
    Private Function GetGroupContactInfo() As String

        Dim strSql As String = ""
        If NZInt(GroupID, 0) > 0 Or Len(Trim(ChkRecipient.SelectedValue)) > 0 Then
            ' The subquery opens "IN (", and GetTagNames adds the tag filter before the final ")"
            ' closes it.
            strSql &= "vwCtcPRoles.RoleID IN (SELECT DISTINCT RT.RoleID FROM tblCtcGroupRoles GR LEFT JOIN tblCtcRoleTags RT ON GR.TagName=RT.TagName LEFT JOIN vwCtcPRoles PR ON RT.RoleID=PR.RoleID WHERE "
            strSql &= "GR.GroupID = " & SQLQuotes(GroupID, DBType.DBNumeric) & " " _
               & GetTagNames() & ")"
            Return strSql
        Else
            ClientScript.RegisterClientScriptBlock(Me.GetType(), "ErrorSearch", "<script>alert('Unable to retrieve contact for group and role');</script>")
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Tags A and B give "AND (GR.TagName=A" followed by "OR GR.TagName=B)", each tag quoted by
    ''' SQLQuotes. With no tag selected the filter is "AND GR.TagName=''".
    ''' </summary>
    Private Function GetTagNames() As String
        Dim strTag As String = ""
        Dim i As Integer = 0
        For Each item As ListItem In ChkRecipient.Items
            If item.Selected Then
                strTag &= IIf(Len(strTag) > 0, "OR GR.TagName=", "AND (GR.TagName=") & SQLQuotes(item.Value)
            End If
        Next
        strTag &= IIf(Len(strTag) > 0, ")", "AND GR.TagName=''")
        Return strTag
    End Function

    Private Function RepopulateTargetCount() As Integer
        ' Counts distinct roles rather than people, and writes the same number into the label and
        ' into the confirmation prompt on Send.
        Dim strSql As String = "SELECT COUNT(DISTINCT RT.RoleID) FROM tblCtcGroupRoles GR LEFT JOIN tblCtcRoleTags RT ON GR.TagName=RT.TagName LEFT JOIN vwCtcPRoles PR ON RT.RoleID=PR.RoleID WHERE GR.GroupID=" & SQLQuotes(GroupID, DBType.DBNumeric) & "  " & GetTagNames()
        Dim iCnt As Integer = NZInt(ExecSQLScalar(strSql), 0)
        lblSL.Text = NZStr(CStr(iCnt), "")

        btnSend.ConfirmationMessage = "Please confirm that you want this message to be sent out to " & NZStr(CStr(iCnt), "") & " recepients." & "\nClick ""cancel"" if this is a mistake."
        Return iCnt
    End Function

    ''' <summary>
    ''' Works on rtaEdit rather than the argument, and sets FileID to -1 only when the deletion
    ''' reports success.
    ''' </summary>
    Friend Sub RichTextFileDeletion(ByVal richTextAttachFile As RichTextAttachFile)
        Dim strVersion As String = KBAPI.GetLatestVersion(rtaEdit.InfoID)
        Dim strErr As String = ""
        If KBAPI.DelAllVerFiles(rtaEdit.InfoID, strVersion, strErr) Then
            rtaEdit.FileID = -1
        End If
    End Sub

    ''' <summary>
    ''' Strings have single quotes doubled, so O'Neil becomes N'O''Neil' by default. Dates and
    ''' numbers that fail their check become NULL, and a type with no case returns an empty string.
    ''' </summary>
    Friend Function SQLQuotes2(ByVal Data As Object, Optional ByVal DataType As DBType = DBType.DBStringN) As String
        Dim strResult As String = ""
        Select Case DataType
            Case DBType.DBFunction
                strResult = CStr(Data)
            Case DBType.DBString
                strResult = "'" & Replace(ReplaceWordSpecialChar(CStr(Data)), "'", "''") & "'"
            Case DBType.DBStringN
                strResult = "N'" & Replace(ReplaceWordSpecialChar(CStr(Data)), "'", "''") & "'"
            Case DBType.DBDate
                If IsDate(Data) Then
                    strResult = "'" & Format(CDate(Data), "d MMM yyyy") & "'"
                Else
                    strResult = "NULL"
                End If
            Case DBType.DBDateTime
                If IsDate(Data) Then
                    strResult = "'" & Format(CDate(Data), "d MMM yyyy HH:mm:ss.fff") & "'"
                Else
                    strResult = "NULL"
                End If
            Case DBType.DBShortDateTime
                If IsDate(Data) Then
                    strResult = "'" & Format(CDate(Data), "d MMM yyyy HH:mm") & "'"
                Else
                    strResult = "NULL"
                End If
            Case DBType.DBNumeric
                If IsNumeric(Data) Then
                    strResult = Replace(CStr(Data), "'", "")
                Else
                    strResult = "NULL"
                End If
        End Select
        Return strResult
    End Function

    Friend Function ReplaceWordSpecialChar(ByVal strText As String) As String
        ' Maps six character codes to a quote, a double quote, the letter o or a hyphen before
        ' quoting.
        Dim strResult As String = Replace(Replace(Replace(Replace(Replace(Replace(strText, Chr(145), "'"), Chr(146), "'"), Chr(147), """"), Chr(148), """"), Chr(149), "o"), Chr(150), "-")
        Return strResult
    End Function

    Private Sub ChkRecipient_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkRecipient.SelectedIndexChanged
        ' Keeps the label and the Send confirmation prompt in step with the checked roles.
        RepopulateTargetCount()
    End Sub
End Class
