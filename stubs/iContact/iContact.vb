' Stand-in for the vendor's iContact library (persons, roles, groups and contact records), written
' from the module's calls and working on the module's database.
Namespace iContact

    Public Module iContact

        Public Enum ContactType
            Email = 1
            SMS = 2
            Followup = 3
            Attendance = 5
        End Enum

        ''' <summary>The PersonID of the signed-in login (tblCtcPersons.LoginID), 0 when none.</summary>
        Public Function GetCurrentPersonID() As Integer
            Dim LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()
            If LoginID <= 0 Then Return 0
            Return Db.ToInt(Db.Scalar("SELECT TOP 1 PersonID FROM tblCtcPersons WHERE LoginID=@p0", LoginID))
        End Function

        ''' <summary>Contact records: a checked-out record is a tblCtcContact row with OStatus 'T' until checked in.</summary>
        Public Class CtcComms

            ''' <summary>Reserves a new contact record of ContactType; returns its id, 0 with ErrMsg on failure.</summary>
            Public Shared Function CheckoutNewCR(ByVal Template As String, ByVal ContactType As Integer, ByRef ErrMsg As String) As Integer
                Try
                    Return Db.ToInt(Db.Scalar("INSERT INTO tblCtcContact (Category, Medium, OStatus, CreatedDate, ModifiedDate) VALUES (@p0, @p1, 'T', GETDATE(), GETDATE()); SELECT SCOPE_IDENTITY();",
                        Template, [Enum].GetName(GetType(ContactType), ContactType)))
                Catch ex As Exception
                    ErrMsg = ex.Message
                    Return 0
                End Try
            End Function

            ''' <summary>Commits a reserved record; returns its ContactID, 0 with ErrMsg when there is none.</summary>
            Public Shared Function CheckinCR(ByVal CRID As Integer, ByRef ErrMsg As String) As Integer
                Try
                    If Db.NonQuery("UPDATE tblCtcContact SET OStatus=NULL, ModifiedDate=GETDATE() WHERE ContactID=@p0 AND OStatus='T'", CRID) > 0 Then Return CRID
                    ErrMsg = "No checked-out contact record " & CRID
                Catch ex As Exception
                    ErrMsg = ex.Message
                End Try
                Return 0
            End Function

        End Class

    End Module

End Namespace
