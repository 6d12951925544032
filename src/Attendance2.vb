Imports BizCubeMain
Imports EmailSettings
Imports iControls
Imports IGWebAppSecure
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web

''' <summary>
''' Holds the database-side attendance rules shared by the attendance pages. The two
''' CanSaveAttendance overloads hand the save-permission decision to a database function (by login
''' and date) or to a stored procedure (by login, type, record and date range, with a reason
''' message). GetCurAttTypes lists the attendance types that are currently active and apply to a
''' group's type, and Attendance01 uses it to fill its type list.
''' </summary>
Public Module Attendance2

    Public Function CanSaveAttendance(LoginID As Integer, EventDate As DateTime) As Boolean
        ' Any nonzero result from the function allows the save; a null or zero result refuses it.
        Return (NZInt(ExecSQLScalar("SELECT dbo.fnAtt_CanSaveAttendance(" & LoginID & "," & SQLQuotes(EventDate, DBType.DBDate) & ")", 240, False, ""), 0) <> 0)
    End Function
    Public Function CanSaveAttendance(LoginID As Integer, RefAttContactID As Integer, ContactID As Integer, EventFrom As DateTime, EventTo As DateTime, ByRef RetMsg As String) As Boolean
        Dim DT As DataTable = Nothing
        ' The procedure's output parameters are selected back as a one-row result, which is how
        ' they reach the DataTable.
        If ExecSQLDR("DECLARE @Success bit, @RetMsg nvarchar(1000); EXEC dbo.spAtt_CanSaveAttendance " & LoginID & "," & RefAttContactID & "," & ContactID & "," & SQLQuotes(EventFrom, DBType.DBDateTime) & "," & SQLQuotes(EventTo, DBType.DBDateTime) & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success, @RetMsg AS RetMsg;", DT, 240, False, "") > 0 Then
            ' The procedure's message is returned whether or not the save is allowed.
            RetMsg = CStr(DT.Rows(0)("RetMsg"))
            Return (NZInt(DT.Rows(0)("Success"), 0) <> 0)
        Else
            ' When no row comes back, the save is refused with a generic message.
            RetMsg = "Unexepected error occurred - please inform support"
        End If
        Return False
    End Function


    Friend Function GetCurAttTypes(GroupID As Integer, ByRef DT As DataTable, ByRef RetMsg As String) As Boolean
        Dim LoginID As Object = IGWebAppSecure.Main.GetCurrentLoginID()
        Dim bResult As Boolean = True
        If Not bResult Then
            RetMsg = "No permission for Group"
            Return False
        End If

        DT = Nothing
        ' Types with an empty ForGroupType apply to every group; otherwise ForGroupType must match
        ' this group's type. The active window is inclusive against the server's current time, and
        ' a null bound leaves that side open.
        Dim SQL As String = "SELECT RefAttContactID, AttItem, StartDate, EndDate, DateSelectionType, AttInputType, AttType, MaxDaysBackdate, LockAfterSubmitDays " &
                "FROM vwAttMaster " &
                "WHERE (LEN(ISNULL(ForGroupType, N''))=0 OR ForGroupType IN (SELECT GroupType FROM tblCtcGroups WHERE GroupID=" & GroupID & ")) AND (ActiveDateFrom IS NULL OR ActiveDateFrom<=GETDATE()) " &
                "AND (ActiveDateTo IS NULL OR ActiveDateTo>=GETDATE()) " &
                "ORDER BY DisplayOrder, AttItem"
        ExecSQLDR(SQL, DT, 240, False, "")
        Return True
    End Function

End Module
