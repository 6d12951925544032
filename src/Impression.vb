' Holds three contact-data helpers: one saves a field value for a role, one searches for possible
' duplicate person contacts, and one fills address parts from a country and postal code lookup.
' Each builds a SQL string with values passed through SQLQuotes and runs it through modData. No
' state is shared, so the helpers can be called in any order.
Imports System.Data.SqlClient
Public Module Impression
    Friend Function UpsertCtcFieldData(RoleID As Integer, FieldName As String, FieldData As String) As Boolean
        ' The current login ID is written to both the creator and modifier columns on insert, and
        ' to the modifier column on update.
        Dim UserId As Integer = IGWebAppSecure.Main.GetCurrentLoginID
        ' The INSERT is tried first; if it raises an error, the CATCH block instead updates
        ' FieldData and the modified stamp on rows with the same FieldName and RoleID.
        Dim SQL As String = "BEGIN TRY INSERT INTO tblCtcRoleData (RoleID,FieldName,FieldData,CreatedBy,ModifiedBy,CreatedDate,ModifiedDate) VALUES (" & RoleID & "," & SQLQuotes(FieldName, modData.DBType.DBStringN) & "," & SQLQuotes(FieldData, modData.DBType.DBStringN) & "," & UserId & "," & UserId & ",GETDATE(),GETDATE()) END TRY BEGIN CATCH IF @@ROWCOUNT=0 UPDATE tblCtcRoleData SET FieldData=" & SQLQuotes(FieldData, modData.DBType.DBStringN) & ",ModifiedBy=" & UserId & ",ModifiedDate=GETDATE() WHERE FieldName=" & SQLQuotes(FieldName, modData.DBType.DBStringN) & " AND RoleID=" & RoleID & " END CATCH;"
        ' Reports success only when ExecSQLNonQuery returns a positive count.
        Return modData.ExecSQLNonQuery(SQL) > 0
    End Function
    ''' <summary>Return a datatable of possible duplicate contact candidates.</summary>
    Friend Function GetDuplicatesDT(FirstName As String, Optional MiddleName As String = Nothing, Optional LastName As String = Nothing, Optional Mobile As String = Nothing, Optional Email As String = Nothing, Optional Email1 As String = Nothing) As DataTable
        Dim DupChk As New DataTable
        Dim SQL, Sql1, Sql2, Sql3, Sql4 As String
        Sql1 = ""
        Sql2 = ""
        Sql3 = ""
        Sql4 = ""
        ' Len returns 0 for Nothing, so any omitted optional argument simply skips its clause.
        If Len(FirstName) > 0 Then
            Sql1 = "(FirstName=" & SQLQuotes(FirstName, DBType.DBStringN) & ")"
        End If
        ' The name group ORs an exact first-name match with partial matches on each pair of name
        ' parts. For FirstName "Ann" and LastName "Lee", it matches an exact "Ann" or any row
        ' whose names contain "Ann" and "Lee".
        If Len(FirstName) > 0 And Len(MiddleName) > 0 Then
            Sql1 = Sql1 & IIf(Len(Sql1) > 0, " OR ", "") & "(FirstName LIKE " & SQLQuotes("%" + FirstName + "%", DBType.DBStringN) & " AND MiddleName LIKE " & SQLQuotes("%" + MiddleName + "%", DBType.DBStringN) & ")"
        End If
        If Len(FirstName) > 0 And Len(LastName) > 0 Then
            Sql1 = Sql1 & IIf(Len(Sql1) > 0, " OR ", "") & "(FirstName LIKE " & SQLQuotes("%" + FirstName + "%", DBType.DBStringN) & " AND LastName LIKE " & SQLQuotes("%" + LastName + "%", DBType.DBStringN) & ")"
        End If
        If Len(MiddleName) > 0 And Len(LastName) > 0 Then
            Sql1 = Sql1 & IIf(Len(Sql1) > 0, " OR ", "") & "(MiddleName LIKE " & SQLQuotes("%" + MiddleName + "%", DBType.DBStringN) & " AND LastName LIKE " & SQLQuotes("%" + LastName + "%", DBType.DBStringN) & ")"
        End If
        If Len(Sql1) > 0 Then
            Sql1 = "(" & Sql1 & ")"
        End If
        If Len(Email) > 0 Then
            Sql2 = "(Email1 LIKE " & SQLQuotes("%" + Email + "%", DBType.DBStringN) & " OR Email2 LIKE " & SQLQuotes("%" + Email + "%", DBType.DBStringN) & ")"
        End If
        If Len(Email1) > 0 Then
            Sql3 = "(Email1 LIKE " & SQLQuotes("%" + Email1 + "%", DBType.DBStringN) & " OR Email2 LIKE " & SQLQuotes("%" + Email1 + "%", DBType.DBStringN) & ")"
        End If
        If Len(Mobile) > 0 Then
            ' Spaces are removed on both sides, so the input "0412 345" still matches a stored
            ' "0412345".
            Sql4 = "(REPLACE(Mobile,' ','') LIKE " & SQLQuotes("%" + Replace(Mobile, " ", "") + "%", DBType.DBStringN) & ")"
        End If
        ' The name, email and mobile groups are joined by OR, so matching any one group makes a
        ' row a candidate.
        SQL = Sql1
        If Len(Sql2) > 0 Then SQL = SQL & IIf(Len(SQL) > 0, " OR ", "") & Sql2
        If Len(Sql3) > 0 Then SQL = SQL & IIf(Len(SQL) > 0, " OR ", "") & Sql3
        If Len(Sql4) > 0 Then SQL = SQL & IIf(Len(SQL) > 0, " OR ", "") & Sql4
        ' With no usable input, no query runs and an empty DataTable is returned.
        If Len(SQL) > 0 Then
            ' Only rows with an empty or null Organisation are searched, and at most 100 are
            ' returned.
            SQL = "SELECT TOP 100 RoleID,FirstName,MiddleName,LastName,Mobile,Email1,Email2 FROM vwCtcPRoles WHERE LEN(ISNULL(Organisation,''))=0 AND (" & SQL & ")"
            modSupport.ModuleLog("zzzDupCheck:" & SQL, modLogging.SeverityLvl.DebugInfo, False, False)
            modData.ExecSQLDR(SQL, DupChk)
        End If
        Return DupChk
    End Function

    Public Sub GetAddressFromCountryPostalCode(Country As String, PostalCode As String, ByRef AddrP1 As String, ByRef AddrP2 As String, ByRef AddrP3 As String, ByRef AddrP4 As String, ByRef AddrP5 As String)
        Dim dt As DataTable = Nothing
        Dim SQL As String = "SELECT TOP 1 AddrP1,AddrP2,AddrP3,AddrP4,AddrP5 FROM tblCtcAddrLookup WHERE Country=" & modData.SQLQuotes(Country, modData.DBType.DBStringN) & " AND PostalCode=" & modData.SQLQuotes(PostalCode, modData.DBType.DBStringN)
        ' The ByRef parts are overwritten only when a lookup row is found; otherwise the caller's
        ' values stay unchanged.
        If modData.ExecSQLDR(SQL, dt) > 0 Then
            AddrP1 = modData.NZStr(dt.Rows(0).Item("AddrP1"))
            AddrP2 = modData.NZStr(dt.Rows(0).Item("AddrP2"))
            AddrP3 = modData.NZStr(dt.Rows(0).Item("AddrP3"))
            AddrP4 = modData.NZStr(dt.Rows(0).Item("AddrP4"))
            AddrP5 = modData.NZStr(dt.Rows(0).Item("AddrP5"))
        End If
    End Sub

End Module
