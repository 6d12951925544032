Imports iControls
Imports iContact
Imports iKnowledgeBase
Imports IGWebAppSecure.IGWebAppSecure
Imports IGWebAppSecure.IGWebAppSecure.modData
Imports IGWebAppSecure.IGWebAppSecure.modSupport
Imports Telerik.Web.UI
Partial Public Class EventCourseSMS
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Dim GroupID As Integer
    Dim iRoleID As Integer
    Dim strURL As String
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Runs on every request, before any click handler, so GroupID is always set from the query
    ''' string before the handlers use it; a missing or non-positive GroupID writes a plain message
    ''' and ends the response, and nothing after that point runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblError.Text = ""
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("Missing GroupID - cannot continue.")
            Response.End()
        End If
        ' Runs on postbacks too, so whatever the user typed in the subject is URL-decoded again
        ' before it is saved.
        txtSubject.Text = Server.UrlDecode(txtSubject.Text)
        If Not IsPostBack Then
            Dim iPersonID As Integer = iContact.iContact.GetCurrentPersonID()
            ' Prefills the test-send box with the first non-null Mobile found among the current
            ' person's roles; if there is none, the box is left empty.
            txtTestSend.Text = IIf(Len(ExecSQLScalar("SELECT TOP 1 Mobile FROM tblCtcRoles WHERE PersonID=" & NZInt(iPersonID, 0) & "  and Mobile is not null")) > 0, ExecSQLScalar("SELECT TOP 1 Mobile FROM tblCtcRoles WHERE PersonID=" & NZInt(iPersonID, 0) & "  and Mobile is not null"), "")
            ' CID and DCID are kept in ViewState because they must survive postbacks. LoadData,
            ' the Send guard and the test send all compare or swap these two values.
            ViewState("CID") = NZInt(Request.QueryString("CID"), 0)
            ViewState("DCID") = NZInt(Request.QueryString("DCID"), 0) ' If not supplied, it = 0
            LoadData()

            ' Populate chklist basing on group id
            Dim dt As DataTable = Nothing
            ' Each group role becomes one checkbox, with TagName as its value and RoleName as its
            ' text. GetTagNames later reads the checked values.
            Dim sSQL As String = "SELECT RoleName,TagName FROM tblCtcGroupRoles WHERE GroupID=" & SQLQuotes(GroupID, DBType.DBNumeric)
            If ExecSQLDR(sSQL, dt) > 0 Then
                ChkRecipient.DataSource = dt
                ChkRecipient.DataValueField = "TagName"
                ChkRecipient.DataTextField = "RoleName"
                ChkRecipient.DataBind()
            End If

            ' Sets the recipient label and the Send confirmation text for the initial state, where
            ' nothing is checked.
            RepopulateTargetCount()

        End If

    End Sub

    ''' <summary>
    ''' Counts the distinct roles reached from this group through tblCtcRoleTags, limited by the
    ''' tags GetTagNames adds. It updates the label and the confirmation message and returns the
    ''' same count to btnSend_Click.
    ''' </summary>
    Private Function RepopulateTargetCount() As Integer
        Dim sSQL As String = "SELECT COUNT(DISTINCT PR.RoleID) FROM tblCtcGroupRoles GR " & _
                             "LEFT JOIN tblCtcRoleTags RT ON GR.TagName=RT.TagName " & _
                             "LEFT JOIN vwCtcPRoles PR ON RT.RoleID=PR.RoleID " & _
                             "WHERE GR.GroupID=" & SQLQuotes(GroupID, DBType.DBNumeric) & "  " & GetTagNames()

        Dim intITSL As Integer = NZInt(ExecSQLScalar(sSQL), 0)

        lblSL.Text = NZStr(intITSL, "")
        btnSend.ConfirmationMessage = "Please confirm that you want this message to be sent out to " & NZStr(intITSL, "") & " recepients." & "\nClick ""cancel"" if this is a mistake."
        Return intITSL

    End Function

    Private Sub LoadData()
        Dim dt As DataTable
        If NZInt(ViewState("DCID") > 0, 0) Then ViewState("CID") = ViewState("DCID")

        If NZInt(ViewState("CID"), 0) > 0 Then
            Dim sSQL As String = ""

            sSQL = "SELECT RoleTag, FilterCond, FilterRoleTag, Subject, FromAddress, Medium, URL, Message, TargetDate, " & _
                   "RecCount, InfoID, FileID, ReportID " & _
                   "FROM tblCtcContact WHERE ContactID = " & (ViewState("CID"))

            dt = New DataTable
            If ExecSQLDR(sSQL, dt) > 0 Then
                With dt.Rows(0)
                    txtSubject.Text = NZStr(.Item("Subject"), "")
                    txtmsg.Text = NZStr(.Item("Message"), "")
                End With
                ' Example: CID=12 with DCID=0 loads contact 12 and hides Send. DCID=15 makes CID
                ' 15 as well, so Send stays visible.
                EnableControls(NZInt(ViewState("CID"), 0) = NZInt(ViewState("DCID"), 0)) ' Only enable controls if this message is a brand new record
            Else
                ' An unknown ContactID alerts the user and closes the window instead of leaving an
                ' empty form.
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "ErrDT", "<script>alert('Contact record not found. Please inform the system administrator.');self.close();</script>;")
                Exit Sub
            End If
        End If

    End Sub

    Private Sub EnableControls(bEnable As Boolean)
        btnSend.Visible = bEnable

        If Not bEnable Then _
            lblError.Text = "This message cannot be edited. To changes the message,<br>please cancel and duplicate the existing message."

    End Sub
    ''' <summary>
    ''' Sends to every role matched by the checked tags, but only while CID equals DCID. Once a send
    ''' stores a new ContactID in CID, the guard blocks a second send on the next postback unless
    ''' that ID equals DCID.
    ''' </summary>
    Protected Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        ModuleLog("CID :" & ViewState("CID") & "DCID :" & ViewState("DCID"), SeverityLvl.DebugInfo)
        If NZInt(ViewState("CID"), 0) <> NZInt(ViewState("DCID"), 0) Then
            ClientScript.RegisterClientScriptBlock(Me.GetType(), "mcp", "alert('Invalid')", True)
            Exit Sub

        End If
        Dim sSQL As String = ""
        Dim aMessageID As String = ""
        Dim sTagType As String = ""
        Dim sFileAttachment As String = ""
        Dim iTargetDist As Integer = 0

        ' Recounts with the current checkbox state, so the number passed on reflects what is
        ' checked at click time.
        Dim iTargetCount As Integer = RepopulateTargetCount()
        If iTargetCount = 0 Then
            lblError.Text &= "There are no contact in these roles.<br>"
            Exit Sub
        End If
        ' The count is passed to CreateContact2 as a negative number.
        iTargetCount *= -1

        ' CreateContact2's return value becomes the new CID. InsertContactInfo relies on it to tie
        ' the recipient rows to this contact.
        ViewState("CID") = CreateContact2(GetCurrentLoginID(), Nothing, Nothing, Nothing, Format(Now(), "d MMM yyyy HH:mm"), _
        aMessageID, txtSubject.Text, txtmsg.Text, "SMS", strURL, _
        Nothing, "O", Nothing, iTargetCount, Nothing, Nothing, Nothing, Nothing, Nothing, "P", "Default")


        InsertContactInfo()

    End Sub

    ''' <summary>
    ''' Builds a WHERE fragment that keeps only the vwCtcPRoles rows whose RoleID is linked to the
    ''' group through the checked tags. It uses the same join and tag filter as
    ''' RepopulateTargetCount.
    ''' </summary>
    Private Function GetGroupContactInfo() As String
        Dim ssqlc As String = ""
        If NZInt(GroupID, 0) > 0 Or Len(Trim(ChkRecipient.SelectedValue)) > 0 Then
            ssqlc &= "vwCtcPRoles.RoleID IN (" &
                "SELECT DISTINCT RT.RoleID FROM tblCtcGroupRoles GR " &
                   "LEFT JOIN tblCtcRoleTags RT ON GR.TagName=RT.TagName " &
                   "LEFT JOIN vwCtcPRoles PR ON RT.RoleID=PR.RoleID " &
                   "WHERE " &
               "GR.GroupID = " & SQLQuotes(GroupID, DBType.DBNumeric) & " " & GetTagNames() & ")"
            Return ssqlc
        Else
            ClientScript.RegisterClientScriptBlock(Me.GetType(), "ErrorSearch", "<script>alert('Unable to retrieve contact for group and role');</script>")
            Return ""
        End If
    End Function
    Private Sub InsertContactInfo()
        Dim sContactSQL As String
        Dim sSQL As String = ""
        Dim sContactGroup As String = ""
        sContactGroup = GetGroupContactInfo()

        ' Builds one row per matching role. Status is 'F' when Mobile is null and 'P' otherwise,
        ' and the mobile number goes into ContactedVia.
        sContactSQL = "SELECT " & (ViewState("CID")) & " AS ContactID, vwCtcPRoles.RoleID,(CASE WHEN vwCtcPRoles.Mobile is null Then 'F' ELSE 'P' END), vwCtcPRoles.Mobile " & _
        "FROM vwCtcPRoles"

        ' If the condition is empty, no WHERE clause is added and the SELECT covers the whole
        ' view.
        sContactSQL &= IIf(Len(sContactGroup) > 0, " WHERE " & sContactGroup, "")
        sSQL = "INSERT INTO tblCtcContactInfo (ContactID, RoleID, Status,ContactedVia) " & _
                sContactSQL & "; SELECT SCOPE_IDENTITY() as ContactInfoID;"

        ' SCOPE_IDENTITY is NULL when the INSERT added no rows, so the follow-up steps run only
        ' when at least one recipient row was written.
        If NZInt(ExecSQLScalar(sSQL), 0) > 0 Then
            ' RecCount is taken from the rows actually inserted, including those with status 'F',
            ' rather than from the preview count.
            Dim iTotalRecepients As Integer = NZInt(ExecSQLScalar("SELECT COUNT(RoleID) FROM tblCtcContactInfo WHERE ContactID=" & SQLQuotes(ViewState("CID"), DBType.DBStringN)), 0)

            sSQL = "UPDATE tblCtcContact SET RecCount = " & SQLQuotes(iTotalRecepients, DBType.DBStringN) & " WHERE ContactID = " & SQLQuotes(ViewState("CID"), DBType.DBStringN)
            ExecSQLNonQuery(sSQL)
            UpdateContactViaCID2(ViewState("CID"), "SMS", lblError.Text)

            ClientScript.RegisterClientScriptBlock(Me.GetType(), "mcp", "alert('Your request is being processed')", True)
        End If

    End Sub

    ''' <summary>
    ''' Creates a separate contact addressed only to the numbers typed in the box. The previous CID
    ''' is restored if anything throws.
    ''' </summary>
    Private Sub btnTestSend_Click(sender As Object, e As EventArgs) Handles btnTestSend.Click
        Dim oPrevCID As Object = ViewState("CID")
        Try

            If Len(txtTestSend.Text) = 0 Then
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "mcp", "alert('Please key in a valid mobile number')", True)
                Exit Sub

            End If
            Dim aMessageID As String = ""
            Dim sSQL As String = ""
            ' The count of comma-separated entries is passed as the recipient count. For example,
            ' "91234567,98765432" gives 2.
            Dim aMobileNumbers As String() = Split(txtTestSend.Text, ",")
            Dim Len1 As Integer = UBound(aMobileNumbers) + 1

            ViewState("CID") = CreateContact2(GetCurrentLoginID(), Nothing, Nothing, Nothing, Format(Now(), "d MMM yyyy HH:mm"), _
             NZStr(aMessageID, ""), NZStr(txtSubject.Text, ""), NZStr(txtmsg.Text, ""), "SMS", Nothing, Nothing, _
             "O", Nothing, NZInt(Len1, 0), Nothing, Nothing, Nothing, Nothing, Nothing, "P", "Default")

            ' Inserts one row per entry that fnCtc_GetMultipleEmailAddress returns from the comma
            ' list, each under the current login's role ID with status 'P'.
            sSQL = "INSERT INTO tblCtcContactInfo (ContactID, RoleID, Status,ContactedVia) SELECT " & (ViewState("CID")) & "," & _
                     "" & NZInt(GetRoleID(GetCurrentLoginID(), iContactPickerTextBox.PickerType.Members), 0) & ", 'P' , EmailAddress FROM " & _
                     "[dbo].[fnCtc_GetMultipleEmailAddress](" & NZStr(SQLQuotes2(txtTestSend.Text, DBType.DBStringN)) & ",',')"
            If NZInt(ExecSQLNonQuery(sSQL), 0) > 0 Then
                DefaultServiceSMS_Wake()
                ClientScript.RegisterClientScriptBlock(Me.GetType(), "mcp", "alert('Message Sent')", True)
                ' Copying the new CID into DCID lets a later Send pass the CID=DCID guard. If no
                ' row was inserted, CID still changes but DCID does not, so Send is blocked.
                ViewState("DCID") = ViewState("CID")
            End If
        Catch ex As Exception
            ModuleLog("test send clicked " & ex.Message, SeverityLvl.DebugInfo)
            ViewState("CID") = oPrevCID
            lblError.Text &= "Unable to send the test message.<br>"
        End Try

    End Sub

    ''' <summary>
    ''' Example: with tags A and B checked, this returns "AND (GR.TagName=N'A'OR GR.TagName=N'B')".
    ''' With nothing checked it returns "AND GR.TagName=''", which limits the queries to rows whose
    ''' tag is an empty string.
    ''' </summary>
    Private Function GetTagNames() As String
        Dim sQ As String = ""
        Dim i As Integer = 0

        For Each oItem As ListItem In ChkRecipient.Items
            If oItem.Selected = True Then
                sQ &= IIf(Len(sQ) > 0, "OR GR.TagName=", "AND (GR.TagName=") _
                & SQLQuotes(oItem.Value, DBType.DBStringN)
            End If
        Next
        sQ &= IIf(Len(sQ) > 0, ")", "AND GR.TagName=''")
        Return sQ

    End Function
    ''' <summary>
    ''' Formats a value as an SQL literal according to DataType. Example: O'Brien with DBStringN
    ''' becomes N'O''Brien'. Dates and numbers that fail validation become NULL, and any type not
    ''' listed returns an empty string.
    ''' </summary>
    Friend Overloads Function SQLQuotes2(ByVal Data As Object, Optional ByVal DataType As DBType = DBType.DBStringN) As String

        SQLQuotes2 = ""
        Select Case DataType
            Case DBType.DBFunction
                SQLQuotes2 = CStr(Data)
            Case DBType.DBString
                ' Characters are mapped first so that an apostrophe produced by the mapping is
                ' also doubled.
                SQLQuotes2 = "'" & Replace(ReplaceWordSpecialChar(Data), "'", "''") & "'"
            Case DBType.DBStringN
                SQLQuotes2 = "N'" & Replace(ReplaceWordSpecialChar(Data), "'", "''") & "'"
            Case DBType.DBDate
                If IsDate(Data) = True Then
                    SQLQuotes2 = "'" & Format(CDate(Data), "d MMM yyyy") & "'"
                Else
                    SQLQuotes2 = "NULL"
                End If
            Case DBType.DBDateTime
                If IsDate(Data) = True Then
                    SQLQuotes2 = "'" & Format(CDate(Data), "d MMM yyyy HH:mm:ss.fff") & "'"
                Else
                    SQLQuotes2 = "NULL"
                End If
            Case DBType.DBShortDateTime
                If IsDate(Data) = True Then
                    SQLQuotes2 = "'" & Format(CDate(Data), "d MMM yyyy HH:mm") & "'"
                Else
                    SQLQuotes2 = "NULL"
                End If
            Case DBType.DBNumeric
                If IsNumeric(Data) = True Then
                    SQLQuotes2 = Replace(Data, "'", "")
                Else
                    SQLQuotes2 = "NULL"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Replaces characters 145–150 with plain ASCII: 145 and 146 become an apostrophe, 147 and 148
    ''' become a double quote, 149 becomes "o" and 150 becomes "-".
    ''' </summary>
    Friend Function ReplaceWordSpecialChar(ByVal strText As String) As String

        ReplaceWordSpecialChar = Replace(Replace(Replace(Replace(Replace(Replace(strText, Chr(145), "'"), Chr(146), "'"), Chr(147), """"), Chr(148), """"), Chr(149), "o"), Chr(150), "-")

    End Function

    ''' <summary>
    ''' Refreshes the count label and the confirmation text whenever the checked tags change.
    ''' </summary>
    Private Sub ChkRecipient_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ChkRecipient.SelectedIndexChanged
        RepopulateTargetCount()
    End Sub
End Class
