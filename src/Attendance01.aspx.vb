Imports System.Collections.Generic
Imports Telerik.Web.UI
Imports iControls
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports IGWebAppSecure
Imports System.Xml.Serialization
Imports BizCubeMain


''' <summary>
''' Builds the attendance entry page for one group. The group comes either from an existing
''' attendance record (CID) or straight from the query string (GID), and any invalid input ends the
''' response with a plain-text message. Page_Load picks the path: LoadAtt fills the type list and
''' start date for an existing record, while NewAtt lists the currently configured types for a new
''' one. Both paths go through _BuildAttTypes, which reads the shared GroupID field. LoadAtt must
''' run before the closing script is written, because that script reads RefAttContactID.
''' </summary>
Public Class Attendance01
    Inherits Page

    ''' <summary>
    ''' Set in Page_Load before any loader runs, and read by _BuildAttTypes to choose which
    ''' attendance types apply.
    ''' </summary>
    Dim GroupID As Integer
    Dim AttContactID As Integer
    ''' <summary>
    ''' Stays 0 for a new record; LoadAtt replaces it with the record's attendance-type ID, which is
    ''' then passed to the client script.
    ''' </summary>
    Dim RefAttContactID As Integer

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        RefAttContactID = 0
        ' A CID of 0 or less takes the new-record path, where the group comes from GID instead.
        AttContactID = NZInt(Request.QueryString("CID"), 0)
        If AttContactID > 0 Then
            ' When a record is given, its own tblAttendanceType row decides the group and any GID
            ' in the query string is ignored.
            GroupID = NZInt(ExecSQLScalar("SELECT GroupID FROM tblAttendanceType WHERE ContactID=" & AttContactID, 240, False, ""), 0)
        Else
            GroupID = NZInt(Request.QueryString("GID"), 0)
        End If
        If GroupID <= 0 Then
            ' Response.End stops the page here, so the loaders never run without a positive group.
            Response.Clear()
            Response.Write("Invalid request as GroupID (GID) or Attendance Record (CID) not specified.")
            Response.End()
        End If
        ' PID is copied only when present, so the hidden field otherwise keeps its markup value.
        If Not String.IsNullOrEmpty(Request.QueryString("PID")) Then
            PersonID.Value = Request.QueryString("PID")
        End If
        GroupName.Value = NZStr(ExecSQLScalar("SELECT GroupName FROM tblCtcGroups WHERE GroupID=" & GroupID, 240, False, ""), "")

        If AttContactID > 0 Then
            LoadAtt()
        Else
            NewAtt()
        End If

        ' Emits window.Att with the three IDs as bare numbers, so client code sees RefAttContactID
        ' as 0 when creating a new record.
        headjs.Text = "<script type='text/javascript'>window.Att={ ""AttContactID"":" & AttContactID & ",""GroupID"":" & GroupID & ",""RefAttContactID"":" & RefAttContactID & " };</script>"

    End Sub

    Private Sub LoadAtt()
        Dim DT As DataTable = Nothing
        ' The joins go from the attendance record to its type row, the setup row and the setup's
        ' master contact, whose Subject becomes the type label. Only the first returned row is
        ' used.
        If ExecSQLDR("SELECT M.Subject AS AttItem, ATT.TargetDate AS StartDate, ATT.EndDate, ASM.RefAttContactID " &
                "FROM tblAttSetupMain AS ASM INNER JOIN tblCtcContact AS M ON ASM.RefAttContactID = M.ContactID INNER JOIN " &
                "tblAttendanceType AS AT ON ASM.RefAttContactID = AT.RefContactID INNER JOIN tblCtcContact AS ATT ON AT.ContactID = ATT.ContactID " &
                "WHERE ATT.ContactID=" & AttContactID, DT, 240, False, "") > 0 Then
            RefAttContactID = NZInt(DT.Rows(0)("RefAttContactID"), 0)
            ' Passing the record's own type makes it preselected, even if it is no longer among
            ' the currently active types.
            _BuildAttTypes(NZStr(DT.Rows(0)("AttItem"), ""), RefAttContactID)
            AttDate.Items.Insert(0, New ListItem(Format(DT.Rows(0)("StartDate"), "d MMM yyyy")))
            AttDate.Items(0).Selected = True
        Else
            Response.Clear()
            Response.Write("Cannot edit attendance record - invalid data.")
            Response.End()
        End If
    End Sub

    Private Sub NewAtt()
        _BuildAttTypes("", -1)
        ' With no applicable types there is nothing the user could choose, so the page stops.
        If AT.Items.Count <= 0 Then
            Response.Clear()
            Response.Write("There are currently no configured attendance types for your group - please check with support.")
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' Fills the AT list with text AttItem and value RefAttContactID. A SelRefAttContactID of 0 or
    ''' less means nothing is preselected.
    ''' </summary>
    Private Sub _BuildAttTypes(SelAttItem As String, SelRefAttContactID As Integer)
        Dim DT As DataTable = Nothing
        Dim bFound As Boolean = False
        If GetCurAttTypes(GroupID, DT, "") Then
            For Each DR As DataRow In DT.Rows
                ' The positive-ID check keeps rows whose ID is missing or 0 from matching the "no
                ' selection" value.
                If SelRefAttContactID = NZInt(DR("RefAttContactID"), 0) And SelRefAttContactID > 0 Then
                    bFound = True
                    AT.Items.Add(New ListItem(CStr(DR("AttItem")), CStr(DR("RefAttContactID"))))
                    AT.Items(AT.Items.Count - 1).Selected = True
                Else
                    AT.Items.Add(New ListItem(CStr(DR("AttItem")), CStr(DR("RefAttContactID"))))
                End If
            Next
        End If

        ' A record whose type has dropped out of the active list still gets its type appended and
        ' selected, provided a label was found.
        If Len(SelAttItem) > 0 And SelRefAttContactID > 0 And Not bFound Then
            AT.Items.Add(New ListItem(SelAttItem, CStr(SelRefAttContactID)))
            AT.Items(AT.Items.Count - 1).Selected = True
        End If

        ' A single option gets no prompt, so it stays the default choice. The prompt's empty value
        ' lets the page tell an unchosen type apart from a real one.
        If AT.Items.Count > 1 Then AT.Items.Insert(0, New ListItem("-Select an attendance type-", ""))  'Place a "-select-" option at the very top of the list.

    End Sub

End Class
