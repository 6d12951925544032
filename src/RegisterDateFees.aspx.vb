' Shows a grid of roles for the group named in the query string, each with up to four registration
' fees, under four date and title columns. It also saves what the user edits. On the first load
' the page sets a default sort and fills the grid, and a sort click stores the new expression in
' view state and refills it. The register button reads the shared date and title boxes from the
' grid header once. It then calls a stored procedure for each row, which returns a success bit and
' a message, and it stops at the first rejected role.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports iControls
Imports iContact

Partial Public Class RegisterDateFees
    Inherits System.Web.UI.Page
    Private GroupID As Integer

    ''' <summary>
    ''' Holds the rows last bound to the grid and is rebuilt by each LoadData call.
    ''' </summary>
    Public TblHeader As DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If Not Page.IsPostBack Then

            ' init sorting
            ViewState("SortExp") = "RoleName"

            LoadData()
        End If
    End Sub

    Private Sub LoadData()

        Dim strSQL As String

        ' The sort expression is placed straight after ORDER BY, so it must name a column the
        ' table function returns.
        strSQL = "SELECT * FROM fnCtc_RegistrationDatesFees (" & SQLQuotes(GroupID, DBType.DBNumeric) & ") ORDER BY " & SanitizeField(ViewState("SortExp"), 100)

        TblHeader = Nothing ' To force refresh the datatable

        ExecSQLDR(strSQL, TblHeader, 240)

        ' Only the first row's slot-1 values are logged, at debug level, and the check avoids
        ' indexing row 0 of an empty result.
        If TblHeader.Rows.Count > 0 Then
            ModuleLog("RegDate : " & TblHeader.Rows(0).Item("RegDate1") & " RegTitle : " & TblHeader.Rows(0).Item("RegTitle1") & " RegFees : " & TblHeader.Rows(0).Item("RegFees1"), SeverityLvl.DebugInfo)
        End If

        dgRegDateFees.DataSource = TblHeader
        dgRegDateFees.DataBind()
    End Sub

    Private Sub dgRegDateFees_Sorting(sender As Object, e As GridViewSortEventArgs) Handles dgRegDateFees.Sorting
        ' Only the expression is kept and the event's direction is not used, so the query always
        ' uses the default ascending ORDER BY.
        ViewState("SortExp") = e.SortExpression

        LoadData()
    End Sub

    Protected Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click

        Dim strSQL As String = ""
        Dim TblStatus As DataTable
        Dim row As GridViewRow
        Dim SignupDesc As TextBox
        Dim intLID As Integer
        Dim RegFees1, RegFees2, RegFees3, RegFees4 As TextBox
        Dim txtRegDate1, txtRegDate2, txtRegDate3, txtRegDate4, txtRegTitle1, txtRegTitle2, txtRegTitle3, txtRegTitle4 As TextBox
        Dim lblRoleName As Label
        Dim blnAllSaved As Boolean = False

        GroupID = NZInt(Request.QueryString("GroupID"), 0)

        intLID = iGWebAppSecure.Main.GetCurrentLoginID()

        ' Dates and titles are single boxes in the header row, shared by every role, while fees
        ' and the signup description come from each data row.
        txtRegDate1 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegDate1"), TextBox)
        txtRegTitle1 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegTitle1"), TextBox)
        txtRegDate2 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegDate2"), TextBox)
        txtRegTitle2 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegTitle2"), TextBox)
        txtRegDate3 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegDate3"), TextBox)
        txtRegTitle3 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegTitle3"), TextBox)
        txtRegDate4 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegDate4"), TextBox)
        txtRegTitle4 = CType(Me.dgRegDateFees.HeaderRow().FindControl("RegTitle4"), TextBox)

        For Each row In Me.dgRegDateFees.Rows

            lblRoleName = CType(row.FindControl("RoleName"), Label)

            SignupDesc = CType(row.FindControl("SignupDesc"), TextBox)

            RegFees1 = CType(row.FindControl("RegFees1"), TextBox)
            RegFees2 = CType(row.FindControl("RegFees2"), TextBox)
            RegFees3 = CType(row.FindControl("RegFees3"), TextBox)
            RegFees4 = CType(row.FindControl("RegFees4"), TextBox)

            ' An empty date, title or description is sent as SQL NULL, but fees always go through
            ' the numeric quoting. The trailing SELECT returns the two output parameters as a
            ' one-row table.
            strSQL = "DECLARE @SuccessBit Bit, @OutputResult NVARCHAR(800); " &
                "EXEC spCtc_CheckRegDateFees " & intLID & "," & GroupID & "," & SQLQuotes(lblRoleName.Text, DBType.DBStringN) & "," &
                "" & IIf(txtRegDate1.Text.Length > 0, SQLQuotes(txtRegDate1.Text, DBType.DBStringN), "NULL") & "," &
                "" & IIf(txtRegTitle1.Text.Length > 0, SQLQuotes(txtRegTitle1.Text, DBType.DBStringN), "NULL") & "," &
                "" & SQLQuotes(RegFees1.Text, DBType.DBNumeric) & "," &
                "" & IIf(txtRegDate2.Text.Length > 0, SQLQuotes(txtRegDate2.Text, DBType.DBStringN), "NULL") & "," &
                "" & IIf(txtRegTitle2.Text.Length > 0, SQLQuotes(txtRegTitle2.Text, DBType.DBStringN), "NULL") & "," &
                "" & SQLQuotes(RegFees2.Text, DBType.DBNumeric) & "," &
                "" & IIf(txtRegDate3.Text.Length > 0, SQLQuotes(txtRegDate3.Text, DBType.DBStringN), "NULL") & "," &
                "" & IIf(txtRegTitle3.Text.Length > 0, SQLQuotes(txtRegTitle3.Text, DBType.DBStringN), "NULL") & "," &
                "" & SQLQuotes(RegFees3.Text, DBType.DBNumeric) & "," &
                "" & IIf(txtRegDate4.Text.Length > 0, SQLQuotes(txtRegDate4.Text, DBType.DBStringN), "NULL") & "," &
                "" & IIf(txtRegTitle4.Text.Length > 0, SQLQuotes(txtRegTitle4.Text, DBType.DBStringN), "NULL") & "," &
                "" & SQLQuotes(RegFees4.Text, DBType.DBNumeric) & "," &
                "" & IIf(SignupDesc.Text.Length > 0, SQLQuotes(SignupDesc.Text, DBType.DBStringN), "NULL") _
                        & ",@SuccessBit OUTPUT,@OutputResult OUTPUT;SELECT @SuccessBit AS SuccessBit,@OutputResult AS OutputResult;"

            TblStatus = Nothing

            ' Each role is saved by its own call, so roles handled before a rejected one stay
            ' saved.
            ExecSQLDR(strSQL, TblStatus, 240)

            ' For example, with three roles where the second is rejected, the first is saved, the
            ' procedure's message is shown, the loop ends and no alert appears.
            If TblStatus.Rows(0)("SuccessBit") = 0 Then
                lblErr.Text = TblStatus.Rows(0)("OutputResult")
                blnAllSaved = False
                Exit For
            Else
                ' Set on each successful row. The alert is added after the loop, and only when no
                ' role was rejected.
                blnAllSaved = True
            End If

        Next

        ' With no grid rows the loop never runs, so blnAllSaved stays False and no alert is shown.
        If blnAllSaved Then
            ClientScript.RegisterClientScriptBlock(Me.Page.GetType(), "RegisterDone", "alert('Register Successful.')", True)
        End If
    End Sub
End Class
