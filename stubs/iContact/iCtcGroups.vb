' Part of the stand-in for the vendor's iContact library: group membership. A role belongs to a
' group's role when tblCtcRoleTags tags it with that group role's TagName (tblCtcGroupRoles).
Namespace iContact

    Public Module iCtcGroups

        ''' <summary>Tags RoleID into GroupID's role RoleName; ErrMsg tells why it could not.</summary>
        Public Function AddPersonToGroupRole(ByVal RoleID As Integer, ByVal GroupID As Integer, ByVal RoleName As String, Optional ByRef ErrMsg As String = "") As Boolean
            Try
                Dim TagName As String = GetGroupRoleTagName(GroupID, RoleName)
                If TagName = "" Then
                    ErrMsg = "Group " & GroupID & " has no role " & RoleName
                    Return False
                End If
                Db.NonQuery("IF NOT EXISTS (SELECT 1 FROM tblCtcRoleTags WHERE RoleID=@p0 AND TagName=@p1) " &
                    "INSERT INTO tblCtcRoleTags (RoleID, TagName, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) VALUES (@p0, @p1, @p2, GETDATE(), @p2, GETDATE())",
                    RoleID, TagName, IGWebAppSecure.Main.GetCurrentLoginID())
                Return True
            Catch ex As Exception
                ErrMsg = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Removes RoleID from every role of GroupID.</summary>
        Public Function RemovePersonFromGroup(ByVal RoleID As Integer, ByVal GroupID As Integer, ByRef ErrMsg As String, Optional ByVal Reserved As Object = Nothing) As Boolean
            Try
                Db.NonQuery("DELETE RT FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName WHERE RT.RoleID=@p0 AND GR.GroupID=@p1", RoleID, GroupID)
                Return True
            Catch ex As Exception
                ErrMsg = ex.Message
                Return False
            End Try
        End Function

        Public Function GetGroupName(ByVal GroupID As Integer) As String
            Return CStr(If(Db.Scalar("SELECT GroupName FROM tblCtcGroups WHERE GroupID=@p0", GroupID), ""))
        End Function

        ''' <summary>The TagName of GroupID's role RoleName, "" when the group has no such role.</summary>
        Public Function GetGroupRoleTagName(ByVal GroupID As Integer, ByVal RoleName As String, Optional ByVal Reserved As Object = Nothing) As String
            Return CStr(If(Db.Scalar("SELECT TOP 1 TagName FROM tblCtcGroupRoles WHERE GroupID=@p0 AND RoleName=@p1", GroupID, RoleName), ""))
        End Function

        ''' <summary>The groups and roles of RoleID's person, one "Group (Role)" a line.</summary>
        Public Function GetInvolvedGroupAndRoles(ByVal RoleID As Integer) As String
            Dim Lines As New List(Of String)
            For Each Row As DataRow In Db.Table("SELECT G.GroupName, GR.RoleName FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName " &
                    "INNER JOIN tblCtcGroups G ON GR.GroupID=G.GroupID WHERE RT.RoleID=@p0 ORDER BY G.GroupName, GR.RoleName", RoleID).Rows
                Lines.Add(CStr(Row("GroupName")) & " (" & CStr(Row("RoleName")) & ")")
            Next
            Return String.Join("<br />", Lines)
        End Function

        ''' <summary>True when the signed-in user's person belongs to GroupID.</summary>
        Public Function IsInGroup2(ByVal GroupID As Integer, ByVal IncludeSubGroups As Boolean) As Boolean
            Return IsInGroupByPersonID(GetCurrentPersonID(), GroupID, IncludeSubGroups)
        End Function

        Public Function IsInGroupAndRole(ByVal PersonID As Integer, ByVal GroupID As Integer, ByVal RoleName As String) As Boolean
            Return Db.ToInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName " &
                "INNER JOIN tblCtcRoles R ON RT.RoleID=R.RoleID WHERE R.PersonID=@p0 AND GR.GroupID=@p1 AND GR.RoleName=@p2", PersonID, GroupID, RoleName)) > 0
        End Function

        Public Function IsInGroupByPersonID(ByVal PersonID As Integer, ByVal GroupID As Integer, ByVal IncludeSubGroups As Boolean) As Boolean
            Return Db.ToInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName " &
                "INNER JOIN tblCtcRoles R ON RT.RoleID=R.RoleID WHERE R.PersonID=@p0 AND GR.GroupID=@p1", PersonID, GroupID)) > 0
        End Function

    End Module

End Namespace
