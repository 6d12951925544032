Imports BizCubeMain.modMainTblCol
Imports FarPoint.Web.Spread
Imports FarPoint.Excel

Public Class AssimilationListing
    Inherits System.Web.UI.Page

#Region "Page Events"
    ''' <summary>
    ''' On the first request only, the three filter lists are filled before the first LoadData call,
    ''' so the initial query uses their starting selections. Postbacks keep the control state and
    ''' reload through the event handlers below.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            PG_TryPopulateList(Status)
            PG_TryPopulateList(Decision)
            PG_TryPopulateList(Category)

            LoadData(False)
        End If
    End Sub

    ''' <summary>
    ''' Builds a WHERE clause from the filter controls, queries vwAsmAssimilationList and binds the
    ''' rows to the spread. Refresh is True only when the grid's update command asks for a reload,
    ''' and its negation is passed on to PopulateSpread.
    ''' </summary>
    Private Sub LoadData(Optional Refresh As Boolean = False)
        Dim sDetailCols As String
        Dim sdbCols As String
        Dim dtCols As DataTable
        Dim dt As DataTable
        Dim strAlert As String
        Dim sType As String
        Dim sTmpTbl As String
        Dim sSQL As String

        strAlert = ""
        sTmpTbl = ""
        sdbCols = ""
        sDetailCols = ""
        dtCols = New DataTable
        dt = New DataTable

        ' sDetailCols becomes the SELECT column list. If it comes back empty, no query runs and
        ' the grid is left as it was, but any alert is still shown.
        Call GetModuleTableColsAndNames(dtCols, "Asm", "Edit", sDetailCols, False, strAlert)

        If Len(sDetailCols) > 0 Then
            ' The status condition always opens the clause, so each later filter can begin with "
            ' AND ". With no status chosen, only Process and Open rows are listed.
            sType = IIf(Len(Status.SelectedValue) > 0, "Status=" & SQLQuotes(Status.SelectedValue, DBType.DBStringN), "Status IN ('Process','Open')")
            sType &= IIf(Len(Decision.SelectedValue) > 0, " AND DecisionType=" & SQLQuotes(Decision.SelectedValue, DBType.DBStringN), "")
            sType &= IIf(Len(Category.SelectedValue) > 0, " AND Category=" & SQLQuotes(Category.SelectedValue, DBType.DBStringN), "")
            ' The entry point text goes into LIKE as typed, so any wildcards come from what the
            ' user entered.
            sType &= IIf(Len(EntryPoint.Text) > 0, " AND EntryPoint LIKE " & SQLQuotes(EntryPoint.Text, DBType.DBStringN), "")
            sType &= IIf(dteFrom.IsEmpty, Nothing, " AND EntryDate >= " & SQLQuotes(dteFrom.SelectedDate, DBType.DBDate))
            ' The upper bound is the start of the day after dteTo, so entries at any time on the
            ' dteTo day still match.
            sType &= IIf(dteTo.IsEmpty, Nothing, " AND EntryDate < DATEADD(dd, 1, CONVERT(DATETIME," & SQLQuotes(dteTo.SelectedDate, DBType.DBDate) & ",102))")

            sSQL = "SELECT " & sDetailCols & " FROM vwAsmAssimilationList WHERE " & sType & " ORDER BY " & rblOrderBy.SelectedValue
            ExecSQLDR(sSQL, dt)

            ' Rows and column definitions are both required to show the grid; with either missing
            ' it is hidden.
            If dt.Rows.Count > 0 And dtCols.Rows.Count > 0 Then
                fpsItemDetails.Visible = True
                Call PopulateSpread(fpsItemDetails, dtCols, dt, "Edit", sdbCols, sTmpTbl, , , , (Not Refresh))
                fpsItemDetails.ActiveSheetView.DefaultRowHeight = 45
                fpsItemDetails.ActiveSheetView.RowHeader.Visible = False

                ' Passes the column and key lists from PopulateSpread to client script as the
                ' arrays dbCols and dbKeys.
                ScriptManager.RegisterStartupScript(Me.Page, Page.GetType, "dbVars", vbCrLf & "var dbCols = [" & sdbCols & "];" & vbCrLf & "var dbKeys = [" & sTmpTbl & "];" & vbCrLf, True)
            Else
                fpsItemDetails.Visible = False
            End If
        End If

        If Len(strAlert) > 0 Then
            ' Backslashes are escaped before single quotes; in the other order, the backslash
            ' added for each quote would be doubled.
            ClientScript.RegisterClientScriptBlock(Page.GetType, "Err", "ajaxError('" & Replace(Replace(strAlert, "\", "\\"), "'", "\'") & "');", True)
        End If
    End Sub

    Private Sub fpsItemDetails_UpdateCommand(ByVal sender As Object, ByVal e As SpreadCommandEventArgs) Handles fpsItemDetails.UpdateCommand
        ' Client script sets hRefresh to 1 to request a reload through the grid's update command.
        ' It is cleared first so the next update does not reload again, and e.Handled stops the
        ' default update handling.
        If NZInt(Me.hRefresh.Value, 0) = 1 Then
            Me.hRefresh.Value = ""
            Call LoadData(True)
            e.Handled = True
        End If
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadData(False)
    End Sub

    Protected Sub rblOrderBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rblOrderBy.SelectedIndexChanged
        LoadData(False)
    End Sub

    Protected Sub btnExportXLS_Click(sender As Object, e As EventArgs) Handles btnExportXLS.Click
        ' SaveAsViewed exports the sheet as it is currently shown, not the raw bound data.
        fpsItemDetails.SaveExcelToResponse("AssimilationExport.xls", ExcelSaveFlags.SaveAsViewed)
    End Sub

#End Region
End Class
