Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.Script.Serialization
Imports Telerik.Web.UI

Imports System.Runtime.Serialization.Json
Imports System.Web.HttpContext
Imports System.Web.Services.Protocols

Imports iKnowledgeBase
Imports iControls
Imports IGWebAppSecure
Imports iContact
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Imports BizCubeMain
Imports System.Web.SessionState

Imports System.Drawing
Imports iApplication
Imports iEmailSettings


Partial Public Class JSON
    Implements System.Web.IHttpHandler, IReadOnlySessionState

#Region "Main Functions"


    ''' <summary>
    ''' Applies a participant's edited fields in two stages. Each recognised field is first written
    ''' on its own through UpdateRegIndexAll. Then one SQL batch updates the main registration row
    ''' and the linked role and person rows, setting only the columns whose fields were edited. A
    ''' single JSON reply is sent either way. The first failing per-field write stops the method,
    ''' and fields written before it stay written.
    ''' </summary>
    Private Sub UpdateParticipant(ByVal Data As Object)
        Dim lngRegID As Integer = 0, intRegIndex As Integer = 0
        Dim strPhone As String, strEmail As String, strDateOfBirth As String, strNOKName As String, strNOKContact As String, strNRIC As String, strGName As String, strFName As String
        Dim strCarPark As String, strTransportFrom As String, strTransportTo As String, strTShirt As String, strSQL As String, strTagName As String
        Dim strPassportName As String, strPassportNo As String, strPassportExpiry As String, strGender As String

        ' Unedited fields keep these starting values, but the batch writes a variable into a
        ' column only when its field name is in lstEdited.
        strPhone = ""
        strEmail = ""
        strNOKName = ""
        strNOKContact = ""
        strTransportTo = ""
        strTransportFrom = ""
        strCarPark = ""
        strTShirt = ""
        strSQL = ""
        strGName = ""
        strFName = ""
        strTagName = ""
        strGender = ""
        strDateOfBirth = ""
        strNRIC = ""
        strPassportName = ""
        strPassportNo = ""
        strPassportExpiry = ""

        ' RegID and RegIndex together pick the participant row. NZInt is given 0 as the fallback
        ' for both, and both are concatenated into every WHERE clause of the batch.
        lngRegID = NZInt(Data.RegID, 0)
        intRegIndex = NZInt(Data.RegIndex, 0)

        ' Collects the name of every submitted field. The batch checks this list, not whether a
        ' value is empty, to decide if a column is overwritten, so sending an empty value for a
        ' field still replaces that column.
        Dim lstEdited As New List(Of String)
        ' Data is late bound, so EditData must be an array whose items expose FieldName and
        ' FieldVal. An empty array gives UBound -1, skips the loop, and leaves every column in the
        ' batch assigned to itself.
        For intI As Integer = 0 To UBound(Data.EditData)
            lstEdited.Add(Data.EditData(intI).FieldName)
            ' A field name that matches no Case is ignored by both stages, even though it is
            ' recorded in lstEdited.
            Select Case Data.EditData(intI).FieldName
                Case "GivenName"
                    strGName = NZStr(Data.EditData(intI).FieldVal, "")
                    ' A zero result from UpdateRegIndexAll ends the method with an error reply.
                    ' Any fields handled earlier in the loop have already been written.
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strGName) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "FamilyName"
                    strFName = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strFName) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "TagName"
                    strTagName = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strTagName) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "Gender"
                    ' strGender keeps the raw input. The main and person Sex columns receive only
                    ' its first character, with case unchanged, so "male" gives m.
                    strGender = NZStr(Data.EditData(intI).FieldVal, "")
                    ' The per-field row stores the full word. Input longer than one character is
                    ' judged by its first letter, and a single character by itself. Anything not
                    ' starting with m or M becomes Female, so "male" stores Male, while "F" or "x"
                    ' stores Female.
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, IIf(Len(strGender) > 1, IIf(Left(strGender, 1).ToLower.Equals("m"), "Male", "Female"), IIf(strGender.ToLower.Equals("m"), "Male", "Female"))) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "DOB"
                    ' The raw string goes to the per-field row and to BirthDate. For the person
                    ' row the batch runs it through CONVERT(Date, ...) and splits it into day,
                    ' month and year columns, so it must be a date SQL Server can convert.
                    strDateOfBirth = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strDateOfBirth) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                ' ContactNo writes its own per-field row and also feeds the phone columns of the
                ' main and role rows.
                Case "ContactNo"
                    strPhone = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strPhone) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                ' Tel only feeds the main and role phone columns and has no per-field write.
                ' ContactNo and Tel share strPhone, so when both are sent, the one later in the
                ' array wins.
                Case "Tel"
                    strPhone = NZStr(Data.EditData(intI).FieldVal, "")
                Case "Email"
                    strEmail = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strEmail) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "NRIC"
                    ' The value is upper-cased before both the per-field write and the batch, so
                    ' every table receives the same form of the key.
                    strNRIC = NZStr(Data.EditData(intI).FieldVal, "").ToUpper
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strNRIC) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "PassportName"
                    strPassportName = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strPassportName) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "PassportNo"
                    strPassportNo = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strPassportNo) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "PassportExpiry"
                    strPassportExpiry = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strPassportExpiry) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "NOKName"
                    strNOKName = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strNOKName) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "NOKContactNo"
                    strNOKContact = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strNOKContact) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "TransportTo"
                    strTransportTo = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strTransportTo) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "TransportFrom"
                    strTransportFrom = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strTransportFrom) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "CarPark"
                    strCarPark = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strCarPark) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
                Case "TShirt"
                    strTShirt = NZStr(Data.EditData(intI).FieldVal, "")
                    If UpdateRegIndexAll(lngRegID, intRegIndex, Data.EditData(intI).FieldName, strTShirt) = 0 Then
                        SendJSON(ResultCodes.CustomError, "Error updating tblEvtRegIndexAll for participant's information", , , True)
                        Exit Sub
                    End If
            End Select
        Next intI


        ' The batch runs in a fixed order. The key type is derived from the NRIC, then the main
        ' row is updated, and its RoleID is read to update the role's phone and email. That role's
        ' PersonID is then read to update the person. Each step finds its row through the one
        ' before, so reordering breaks the chain. If no role or person matches, the variable stays
        ' null and that UPDATE touches no row. Unedited columns are assigned to themselves and
        ' keep their values.
        strSQL = "DECLARE @EntityKeyType nvarchar(10); SELECT @EntityKeyType = dbo.fnCtc_CheckSGID (" & SQLQuotes(strNRIC, DBType.DBStringN) & "); " &
            "UPDATE tblEvtRegIndexMain SET FirstName = " & SQLValOrCol(lstEdited.Contains("GivenName"), strGName, "FirstName") & ", " &
            "LastName = " & SQLValOrCol(lstEdited.Contains("FamilyName"), strFName, "LastName") & ", " &
            "DisplayName = " & SQLDisplayName(lstEdited.Contains("GivenName"), strGName, lstEdited.Contains("FamilyName"), strFName) & ", " &
            "Sex = " & SQLValOrCol(lstEdited.Contains("Gender"), IIf(Len(strGender) > 1, Left(strGender, 1), strGender), "Sex") & ", " &
            "BirthDate = " & SQLValOrCol(lstEdited.Contains("DOB"), strDateOfBirth, "BirthDate") & ", " &
            "Tel = " & SQLValOrCol(lstEdited.Contains("ContactNo") OrElse lstEdited.Contains("Tel"), strPhone, "Tel") & ", " &
            "Email = " & SQLValOrCol(lstEdited.Contains("Email"), strEmail, "Email") & ", " &
            "EntityKey = " & SQLValOrCol(lstEdited.Contains("NRIC"), strNRIC, "EntityKey") & ", " &
            "EntityKeyType = " & If(lstEdited.Contains("NRIC"), "@EntityKeyType", "EntityKeyType") & ", " &
            "NOKName = " & SQLValOrCol(lstEdited.Contains("NOKName"), strNOKName, "NOKName") & ", " &
            "NOKContactNo = " & SQLValOrCol(lstEdited.Contains("NOKContactNo"), strNOKContact, "NOKContactNo") & " " &
            "WHERE RegID = " & lngRegID & " AND RegIndex = " & intRegIndex & "; " &
            "DECLARE @RoleID integer; " &
            "SELECT @RoleID = RoleID FROM tblEvtRegIndexMain WHERE RegID = " & lngRegID & " AND RegIndex = " & intRegIndex & "; " &
            "UPDATE tblCtcRoles SET " &
            "Tel1 = " & SQLValOrCol(lstEdited.Contains("ContactNo") OrElse lstEdited.Contains("Tel"), strPhone, "Tel1") & ", " &
            "Email1 = " & SQLValOrCol(lstEdited.Contains("Email"), strEmail, "Email1") & " " &
            "WHERE RoleID = @RoleID; " &
            "DECLARE @PersonID integer; " &
            "SELECT @PersonID = PersonID FROM tblCtcRoles WHERE RoleID = @RoleID; " &
            "UPDATE tblCtcPersons SET " &
            "EntityKey = " & SQLValOrCol(lstEdited.Contains("NRIC"), strNRIC, "EntityKey") & ", " &
            "EntityKeyType = " & If(lstEdited.Contains("NRIC"), "@EntityKeyType", "EntityKeyType") & ", " &
            "FirstName = " & SQLValOrCol(lstEdited.Contains("GivenName"), strGName, "FirstName") & ", " &
            "LastName = " & SQLValOrCol(lstEdited.Contains("FamilyName"), strFName, "LastName") & ", " &
            "DisplayName = " & SQLDisplayName(lstEdited.Contains("GivenName"), strGName, lstEdited.Contains("FamilyName"), strFName) & ", " &
            "Sex = " & SQLValOrCol(lstEdited.Contains("Gender"), IIf(Len(strGender) > 1, Left(strGender, 1), strGender), "Sex") & ", " &
            "BirthdayDD = " & If(lstEdited.Contains("DOB"), "DATEPART(DAY, CONVERT(Date, " & SQLQuotes(strDateOfBirth, DBType.DBStringN) & "))", "BirthdayDD") & ", " &
            "BirthdayMM = " & If(lstEdited.Contains("DOB"), "DATEPART(MONTH, CONVERT(Date, " & SQLQuotes(strDateOfBirth, DBType.DBStringN) & "))", "BirthdayMM") & ", " &
            "BirthdayYY = " & If(lstEdited.Contains("DOB"), "DATEPART(YEAR, CONVERT(Date, " & SQLQuotes(strDateOfBirth, DBType.DBStringN) & "))", "BirthdayYY") & " " &
            "WHERE PersonID = @PersonID;"

        ' A zero result from ExecSQLNonQuery is treated as failure. It is logged with the RegID
        ' and RegIndex and reported as UpdateFailure, and the per-field writes made earlier are
        ' not undone.
        If ExecSQLNonQuery(strSQL) = 0 Then
            ModuleLog("Error updating tblEvtRegIndexMain for participant's information. RegID = " & lngRegID & ", RegIndex = " & intRegIndex, modLogging.SeverityLvl.ErrorNotify)
            SendJSON(ResultCodes.UpdateFailure, "Error updating tblEvtRegMain for participant's information.", , , True)
            Exit Sub

        Else

            ' Success is reported only after every per-field write and the batch have finished.
            SendJSON(ResultCodes.Success, , , , True)
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' When edited, returns the value formatted by SQLQuotes as a string literal; otherwise it
    ''' returns the bare column name, so "Col = Col" keeps the stored value. For example, (True,
    ''' "Ann", "FirstName") gives a literal for Ann, and (False, "Ann", "FirstName") gives
    ''' FirstName.
    ''' </summary>
    Private Function SQLValOrCol(ByVal blnEdited As Boolean, ByVal strVal As String, ByVal strCol As String) As String
        Return If(blnEdited, SQLQuotes(strVal, DBType.DBStringN), strCol)
    End Function

    ''' <summary>
    ''' Builds the DisplayName expression according to which of the two name parts were edited. The
    ''' same text is used in both the main UPDATE and the person UPDATE.
    ''' </summary>
    Private Function SQLDisplayName(ByVal blnGName As Boolean, ByVal strGName As String, ByVal blnFName As Boolean, ByVal strFName As String) As String
        ' When both parts are edited, the result is one literal joined by a single space, so "Ann"
        ' and "Lee" give "Ann Lee".
        If blnGName AndAlso blnFName Then Return SQLQuotes(strGName & " " & strFName, DBType.DBStringN)
        ' When neither part is edited, the column is assigned to itself and keeps its value.
        If Not (blnGName OrElse blnFName) Then Return "DisplayName"
        ' When only one part is edited, the new part is joined with the row's current other
        ' column, read as it was before the UPDATE. ISNULL turns a null column into an empty
        ' string, so a new given name "Ann" with a null LastName gives "Ann " with a trailing
        ' space.
        Return "ISNULL(" & SQLValOrCol(blnGName, strGName, "FirstName") & ", N'') + N' ' + ISNULL(" & SQLValOrCol(blnFName, strFName, "LastName") & ", N'')"
    End Function


#End Region


End Class
