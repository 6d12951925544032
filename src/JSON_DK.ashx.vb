' Saves a batch of survey data sent with Action "SyncBackData". The data goes in four passes, each
' through its own stored procedure: units, then persons, then relationships between persons, then
' new follow-ups for each person. Later passes depend on dictionaries filled by earlier ones: unit
' IDs map to the user name and survey date, and each "unitID|PIdx" key maps to an active/moved-out
' flag and to the person ID the database returned. A failing item adds a line to one message and
' its loop moves on, so a batch can partly save; the reply is success only when that message stays
' empty.
Imports System.Web
Imports System.Web.SessionState
Imports IGWebAppSecure

''' <summary>
''' Implementing IReadOnlySessionState gives the handler read access to session state without taking
''' the session's write lock.
''' </summary>
Public Class JSON_DK
    Implements System.Web.IHttpHandler, IReadOnlySessionState

    Private JR As New JsonFx.Json.JsonReader

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' Any runtime error jumps straight to errout and the rest of the batch is skipped. Such
        ' errors include a member missing on the late-bound jdata or a duplicate key passed to
        ' Dictionary.Add. Rows that earlier stored procedure calls already saved stay saved.
        On Error GoTo errout
        Dim jdata As Object = Nothing
        ' PreprocessWebPart fills jdata through its ByRef argument. When it returns False, this
        ' handler stops without sending any reply of its own.
        If PreprocessWebPart(context, jdata, True, False, False) = False Then
            Exit Sub
        End If
        ' Only "SyncBackData" is handled. Any other Action matches no Case, and the handler
        ' returns without calling SendJSON.
        Dim jAction As String = context.Request.Params("Action")
        Select Case jAction
            Case "SyncBackData"
                Dim SQL As String = ""
                Dim TrackingID As String
                Dim FinalRetMsg As String = ""
                ' The 12-digit timestamp plus "-" prefixes every item's tracking code, followed by
                ' a stage letter and the item's index. For example, the fourth unit gets prefix &
                ' "U3". Two requests within the same second share a prefix.
                TrackingID = Format(Now(), "yyMMddHHmmss") & "-"
                ' Key "unitID|PIdx" maps to 1 when the person's RecStatus is not "X" and to 0 when
                ' it is. The entry is added before the save runs, so it exists even when the save
                ' fails.
                Dim PID_NewMap As New Dictionary(Of String, Integer)
                ' Same "unitID|PIdx" key, mapped to the person ID returned by
                ' spDK_Save_2PersonData. An entry exists only when that save succeeded.
                Dim PIdx_NewMap As New Dictionary(Of String, Integer)
                ' Unit ID maps to Update_NameOfUser and, in Date_NewMap, to Update_SurveyDate.
                ' Only units that saved with "OK" are added. The follow-up pass reads both maps.
                Dim Name_NewMap As New Dictionary(Of String, String)
                'Update_NameOfUser
                Dim Date_NewMap As New Dictionary(Of String, String)
                'Update_SurveyDate

                'Units
                For Idx As Integer = 0 To jdata.Units.length - 1
                    ' jdata and its items are Object, so members such as Units, ID and length are
                    ' resolved at run time. A missing member raises an error that goes to errout.
                    Dim aData As Object = jdata.Units(Idx)
                    Dim jContactCode As String

                    jContactCode = TrackingID & "U" & Idx

                    ' Arguments are positional and must keep the procedure's parameter order. The
                    ' trailing SELECT returns the @RetMsg output, which becomes the scalar that
                    ' ExecSQLScalar reads.
                    SQL = "DECLARE @RetMsg nvarchar(max); EXEC dbo.spDK_Save_1UnitData " & GetCurrentLoginID() & ", " _
                    & SQLQuotes(jContactCode, DBType.DBStringN) & ", " _
                    & SQLQuotes(aData.ID, DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "AddrP1", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "AddrP2", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "AddrP3", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "HouseholdIncome", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "TotalAdultAbove25", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "TotalChildrenBelow25", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "YearsLived", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Remarks", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "AckPDPA", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Update_NameOfUser", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Update_SurveyDate", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Update_chkOK", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Updated", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Respondents", True), DBType.DBStringN) & ", " _
                    & "@RetMsg OUTPUT; SELECT @RetMsg AS RetMsg;"
                    ModuleLog("Save unit data SQL:" & vbCrLf & SQL, SeverityLvl.DebugInfo, True, False)

                    ' NZStr turns a null result into "". An empty string therefore means the
                    ' procedure returned no message at all, which is reported differently from a
                    ' returned error text.
                    Dim RetVal As String = NZStr(ExecSQLScalar(SQL, 240, False, ""), "")
                    If Len(RetVal) = 0 Then
                        FinalRetMsg &= "Unexpected error saving unit " & aData.ID & " (TrackingID: " & jContactCode & "), please check with support." & vbCrLf
                        Continue For
                    End If
                    If RetVal <> "OK" Then
                        FinalRetMsg &= "Error saving unit " & aData.ID & " (TrackingID: " & jContactCode & "), please check with support. " & RetVal & vbCrLf
                        Continue For
                    End If

                    ModuleLog("Unit saved ID:" & aData.ID, SeverityLvl.DebugInfo, True, False)
                    ' A unit ID that appears twice among the saved units makes Add raise an error,
                    ' which ends the whole request through errout.
                    Name_NewMap.Add(aData.ID, aData.Update_NameOfUser)
                    Date_NewMap.Add(aData.ID, aData.Update_SurveyDate)
                Next

                'Persons
                For Idx As Integer = 0 To jdata.Persons.length - 1
                    Dim aData As Object = jdata.Persons(Idx)
                    Dim jContactCode As String
                    Dim jCodeMaster_ID As String

                    jContactCode = TrackingID & "P" & Idx
                    jCodeMaster_ID = GetLookupVal(aData.ID, Date_NewMap)

                    ' This procedure reports success by returning the new person ID instead of
                    ' "OK".
                    SQL = "DECLARE @RetMsg nvarchar(max); EXEC dbo.spDK_Save_2PersonData " & GetCurrentLoginID() & ", " _
                    & SQLQuotes(jContactCode, DBType.DBStringN) & ", " _
                    & SQLQuotes(aData.ID, DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "AddrP2", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "PersonID", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(aData.PIdx, DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "DisplayName", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Sex", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "BirthDate", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Tel1", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Mobile", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Email1", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "MaritalStatus", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Ethnicity", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Religion", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Nationality", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Occupation", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "School", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Interests", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Skills", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "VolunteerArea", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "OtherInvolvement", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "ExclusionList", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "RecStatus", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Source", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(jCodeMaster_ID, DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "Respondent", True), DBType.DBStringN) & ", " _
                    & SQLQuotes(GetProperty(aData, "AckPDPA", True), DBType.DBStringN) & ", " _
                    & "@RetMsg OUTPUT; SELECT @RetMsg AS RetMsg;"
                    ModuleLog("Save person data SQL:" & vbCrLf & SQL, SeverityLvl.DebugInfo, True, False)

                    'Update PIDX-ID map
                    If UCase(GetProperty(aData, "RecStatus", True)) <> "X" Then
                        PID_NewMap.Add(NZStr(aData.ID & "|" & aData.PIdx, ""), 1)
                    Else
                        PID_NewMap.Add(NZStr(aData.ID & "|" & aData.PIdx, ""), 0)
                    End If

                    Dim RetVal As String = NZStr(ExecSQLScalar(SQL, 240, False, ""), "")
                    If Len(RetVal) = 0 Then
                        FinalRetMsg &= "Unexpected error saving person " & aData.ID & ", " & aData.DisplayName & " (TrackingID: " & jContactCode & "), please check with support." & vbCrLf
                        Continue For
                    End If

                    ' The save counts as successful only when RetVal converts to a non-negative
                    ' integer. Any other text is appended to the message as the procedure's error.
                    Dim NewPID As Integer = NZInt(RetVal, -1)
                    'If save OK the RetVal should return NewPID
                    If NewPID >= 0 Then
                        'Add relevant data to lookup dictionary based on the ID-PIdx pair
                        ModuleLog("Person saved PersonID:" & NewPID, SeverityLvl.DebugInfo, True, False)
                        ' The key is built exactly like the PID_NewMap key, so the relationship
                        ' and follow-up passes can look up a person with the same unit ID and PIdx
                        ' pair.
                        PIdx_NewMap.Add(NZStr(aData.ID & "|" & aData.PIdx, ""), NewPID)
                    Else
                        FinalRetMsg &= "Error saving person " & aData.ID & ", " & aData.DisplayName & " (TrackingID: " & jContactCode & "), please check with support. " & RetVal & vbCrLf
                        Continue For
                    End If
                Next

                'Relationships
                Dim PID_A As Integer
                Dim PIdxMaster_A As Integer
                Dim PID_B As Integer
                Dim PIdxMaster_B As Integer
                Dim key_A As String
                Dim key_B As String
                Dim IsActivePerson As Boolean
                ' Both ends of a relationship must be persons from this batch. Example: if A is
                ' absent (-1), the item is skipped. If A is 1 and B is 0 (moved out), it is
                ' skipped silently. If both are 1 but A's save failed (PID_A = -1), an error line
                ' is added. Lines are added only when the relationship's AckPDPA counts as active.
                For Idx As Integer = 0 To jdata.Relationships.length - 1
                    Dim aData As Object = jdata.Relationships(Idx)
                    Dim jContactCode As String

                    jContactCode = TrackingID & "R" & Idx
                    key_A = aData.ID & "|" & aData.PIdx_A
                    key_B = aData.ID & "|" & aData.PIdx_B
                    PIdxMaster_A = GetLookupVal(key_A, PID_NewMap)
                    PIdxMaster_B = GetLookupVal(key_B, PID_NewMap)
                    PID_A = GetLookupVal(key_A, PIdx_NewMap)
                    PID_B = GetLookupVal(key_B, PIdx_NewMap)

                    IsActivePerson = False
                    ' AckPDPA is trimmed and lowercased. Only "true", "1", "y" and "-1" (VB's
                    ' integer True) mark the item as active. Failures for inactive items are
                    ' dropped without any message.
                    Select Case LCase(Trim(GetProperty(aData, "AckPDPA", True)))
                        Case "true", "1", "y", "-1"
                            IsActivePerson = True
                    End Select

                    If PIdxMaster_A < 0 OrElse PIdxMaster_B < 0 Then
                        If IsActivePerson = True Then
                            FinalRetMsg &= "Error saving relationship (TrackingID: " & jContactCode & "), PActive_A / PActive_B not resolved - please check with support." & vbCrLf
                        End If
                        Continue For
                    Else
                        If PIdxMaster_A > 0 AndAlso PIdxMaster_B > 0 Then
                            If PID_A <= 0 Or PID_B <= 0 Then
                                If IsActivePerson = True Then
                                    FinalRetMsg &= "Error saving relationship (TrackingID: " & jContactCode & "), PID_A / PID_B not resolved - please check with support." & vbCrLf
                                End If
                                Continue For
                            End If
                        Else
                            Continue For
                        End If
                    End If

                    ' When execution reaches this call, PID_A and PID_B are both greater than 0.
                    ' The PIdx values fall back to -1 if they are not numeric.
                    SQL = "DECLARE @RetMsg nvarchar(max); EXEC dbo.spDK_Save_3RelationshipData " & GetCurrentLoginID() & ", " _
                                    & SQLQuotes(jContactCode, DBType.DBStringN) & ", " _
                                    & SQLQuotes(aData.ID, DBType.DBStringN) & ", " _
                                    & NZInt(aData.PIdx_A, -1) & ", " _
                                    & NZInt(aData.PIdx_B, -1) & ", " _
                                    & PID_A & ", " _
                                    & PID_B & ", " _
                                    & SQLQuotes(aData.RelationshipAB, DBType.DBStringN) & ", " _
                                    & SQLQuotes(GetProperty(aData, "AckPDPA", True), DBType.DBStringN) & ", " _
                                    & "@RetMsg OUTPUT; SELECT @RetMsg AS RetMsg;"
                    ModuleLog("Save relationship data SQL:" & vbCrLf & SQL, SeverityLvl.DebugInfo, True, False)

                    Dim RetVal As String = NZStr(ExecSQLScalar(SQL, 240, False, ""), "")
                    If Len(RetVal) = 0 Then
                        If IsActivePerson = True Then
                            FinalRetMsg &= "Unexpected error saving relationship (TrackingID: " & jContactCode & "), please check with support." & vbCrLf
                        End If
                        Continue For
                    End If
                    ' Unlike the person procedure, this one signals success with the literal "OK".
                    If RetVal <> "OK" Then
                        If IsActivePerson = True Then
                            FinalRetMsg &= "Error saving relationship (TrackingID: " & jContactCode & "), please check with support. " & RetVal & vbCrLf
                        End If
                        Continue For
                    End If

                    ModuleLog("Relationship saved PID_A:" & PID_A & ", PID_B:" & PID_B & ", RelationshipAB:" & aData.RelationshipAB, SeverityLvl.DebugInfo, True, False)
                Next

                'NewFollowups
                For Idx As Integer = 0 To jdata.Persons.length - 1
                    Dim aData As Object = jdata.Persons(Idx)
                    Dim jContactCode As String
                    Dim NewFollowups As Object
                    Dim PID As Integer
                    Dim NameOfUser As String
                    Dim SurveyDate As String

                    jContactCode = TrackingID & "F" & Idx

                    ' Every person item must carry a NewFollowups array. If it is missing, reading
                    ' .length raises an error and the request ends through errout.
                    NewFollowups = aData.NewFollowups
                    IsActivePerson = False
                    Select Case LCase(Trim(GetProperty(aData, "AckPDPA", True)))
                        Case "true", "1", "y", "-1"
                            IsActivePerson = True
                    End Select

                    If NewFollowups.length > 0 Then
                        ' A PID of -1 means the person was not saved in this batch. Their
                        ' follow-ups are skipped, with a message only when the person is active.
                        PID = GetLookupVal(NZStr(aData.ID & "|" & aData.PIdx, ""), PIdx_NewMap)
                        If PID <= 0 Then
                            If IsActivePerson = True Then
                                FinalRetMsg &= "Error saving followup (TrackingID: " & jContactCode & "), PID not resolved - please check with support." & vbCrLf
                            End If
                            Continue For
                        End If

                        ' A person marked "X" may have saved, but no follow-ups are written for
                        ' them.
                        If UCase(GetProperty(aData, "RecStatus", True)) = "X" Then
                            If IsActivePerson = True Then
                                FinalRetMsg &= "Error saving followup (TrackingID: " & jContactCode & "), Person is moved out - please check with support." & vbCrLf
                            End If
                            Continue For
                        End If

                        ' Name and date come from the person's unit. They are "" when that unit
                        ' was absent or failed to save.
                        NameOfUser = GetLookupVal(aData.ID, Name_NewMap)
                        SurveyDate = GetLookupVal(aData.ID, Date_NewMap)

                        ' Each follow-up gets its own procedure call, and all of one person's
                        ' calls share the same "F" tracking code.
                        For Idx1 As Integer = 0 To NewFollowups.length - 1
                            SQL = "DECLARE @RetMsg nvarchar(max); EXEC dbo.spDK_Save_4FollowupData " & GetCurrentLoginID() & ", " _
                            & SQLQuotes(jContactCode, DBType.DBStringN) & ", " _
                            & PID & ", " _
                            & SQLQuotes(NewFollowups(Idx1).FLType, DBType.DBStringN) & ", " _
                            & SQLQuotes(NewFollowups(Idx1).FLRemarks, DBType.DBStringN) & ", " _
                            & SQLQuotes(SurveyDate, DBType.DBStringN) & ", " _
                            & SQLQuotes(NameOfUser, DBType.DBStringN) & ", " _
                            & SQLQuotes(GetProperty(aData, "AckPDPA", True), DBType.DBStringN) & ", " _
                            & "@RetMsg OUTPUT; SELECT @RetMsg AS RetMsg;"
                            ModuleLog("Save followup data SQL:" & vbCrLf & SQL, SeverityLvl.DebugInfo, True, False)

                            Dim RetVal As String = NZStr(ExecSQLScalar(SQL, 240, False, ""), "")
                            If Len(RetVal) = 0 Then
                                If IsActivePerson = True Then
                                    FinalRetMsg &= "Unexpected error saving followup " & NewFollowups(Idx1).FLType & ", " & aData.DisplayName & " (TrackingID: " & jContactCode & "), please check with support." & vbCrLf
                                End If
                                ' This Continue For moves the inner loop on to the next follow-up.
                                ' The remaining follow-ups for the same person are still
                                ' attempted.
                                Continue For
                            End If
                            If RetVal <> "OK" Then
                                If IsActivePerson = True Then
                                    FinalRetMsg &= "Error saving followup (TrackingID: " & jContactCode & "), please check with support. " & RetVal & vbCrLf
                                End If
                                Continue For
                            End If
                            ModuleLog("Followup saved " & jContactCode, SeverityLvl.DebugInfo, True, False)
                        Next
                    End If
                Next

                ModuleLog("Save done FinalRetMsg:" & FinalRetMsg, SeverityLvl.DebugInfo, True, False)
                ' Any collected line makes the whole reply an error carrying the full text.
                ' Nothing saved earlier in the request is undone.
                If Len(FinalRetMsg) > 0 Then
                    SendJSON(ResultCodes.GenericExceptionMasked, FinalRetMsg, "", False, True)
                Else
                    SendJSON(ResultCodes.Success, "Data saved OK!", "", False, True)
                End If
        End Select
        Exit Sub

errout:
        ' Unhandled errors are logged at urgent severity with the VB error number and description.
        ' The client receives only a generic retry message.
        ModuleLog("Error in iEventAttendance.JSON_DK.ashx.ProcessRequest() : " & Err.Number & ", Description: " & Err.Description & ", Error: " & Err.ToString, SeverityLvl.ErrorNotifyUrgent, False, False)
        SendJSON(ResultCodes.GenericException, "AJAX Error-Please retry. If this happens again, please inform support.", "", False, True)
    End Sub

    ''' <summary>
    ''' Returns -1 for a missing key. The relationship and follow-up checks read -1 as "not in this
    ''' batch or not saved".
    ''' </summary>
    Private Function GetLookupVal(Key As String, ByRef Lookup As Dictionary(Of String, Integer)) As Integer
        If Lookup.ContainsKey(Key) Then
            Return Lookup(Key)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Returns "" for a missing key, which is then passed to the procedures as the value.
    ''' </summary>
    Private Function GetLookupVal(Key As String, ByRef Lookup As Dictionary(Of String, String)) As String
        If Lookup.ContainsKey(Key) Then
            Return Lookup(Key)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' False makes ASP.NET create a new handler instance for each request, so instance fields are
    ''' never shared between requests.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
