' Stand-in for the vendor's iContact library (persons, roles, groups and contact records), written
' from the module's calls and working on the module's database.
Imports System.Configuration
Imports System.IO
Imports System.Net.Mail
Imports System.Web

Namespace iContact

    Public Module iContact

        Public Enum ContactType
            Email = 1
            SMS = 2
            Followup = 3
            Attendance = 5
        End Enum

        ''' <summary>What CreatePersonRoleContact3 returns; every caller asks for the new RoleID.</summary>
        Public Enum PersonRoleContactReturn
            RoleID
            ReturnRoleID
            RoleIDOnly
        End Enum

        ''' <summary>The PersonID of the signed-in login (tblCtcPersons.LoginID), 0 when none.</summary>
        Public Function GetCurrentPersonID() As Integer
            Return GetLoginPersonID(IGWebAppSecure.Main.GetCurrentLoginID())
        End Function

        Friend Function GetLoginPersonID(ByVal LoginID As Integer) As Integer
            If LoginID <= 0 Then Return 0
            Return Db.ToInt(Db.Scalar("SELECT TOP 1 PersonID FROM tblCtcPersons WHERE LoginID=@p0 ORDER BY PersonID", LoginID))
        End Function

        ''' <summary>The personal role of a person: its first role.</summary>
        Public Function GetPersonalRoleID(ByVal PersonID As Integer) As Integer
            Return Db.ToInt(Db.Scalar("SELECT MIN(RoleID) FROM tblCtcRoles WHERE PersonID=@p0", PersonID))
        End Function

        Public Function GetCurrentRoleID(Optional ByVal PickerType As iContactPickerTextBox.PickerType = iContactPickerTextBox.PickerType.Contact) As Integer
            Return GetPersonalRoleID(GetCurrentPersonID())
        End Function

        Public Function GetRoleID(ByVal LoginID As Integer, ByVal PickerType As iContactPickerTextBox.PickerType) As Integer
            Return GetPersonalRoleID(GetLoginPersonID(LoginID))
        End Function

        Public Function GetPersonID(ByVal RoleID As Integer, Optional ByVal ErrMsg As Object = Nothing) As Integer
            Return Db.ToInt(Db.Scalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=@p0", RoleID))
        End Function

        ''' <summary>Creates a person with a personal role and returns the new RoleID (0 with ErrMsg on failure).</summary>
        Public Function CreatePersonRoleContact3(ByVal Title As String, ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String,
                Optional ByVal Field4 As Object = Nothing, Optional ByVal DisplayName As String = "", Optional ByVal Field6 As Object = Nothing,
                Optional ByVal Field7 As Object = Nothing, Optional ByVal Field8 As Object = Nothing, Optional ByVal Field9 As Object = Nothing,
                Optional ByVal Field10 As Object = Nothing, Optional ByVal Field11 As Object = Nothing, Optional ByVal Template As String = "Default",
                Optional ByVal Field13 As Object = Nothing, Optional ByVal Field14 As Object = Nothing, Optional ByVal Field15 As Object = Nothing,
                Optional ByVal Field16 As Object = Nothing, Optional ByVal Field17 As Object = Nothing, Optional ByVal Field18 As Object = Nothing,
                Optional ByVal Field19 As Object = Nothing, Optional ByVal Field20 As Object = Nothing, Optional ByVal Field21 As Object = Nothing,
                Optional ByVal Field22 As Object = Nothing, Optional ByVal Field23 As Object = Nothing, Optional ByVal Field24 As Object = Nothing,
                Optional ByVal Field25 As Object = Nothing, Optional ByVal Field26 As Object = Nothing, Optional ByVal Field27 As Object = Nothing,
                Optional ByVal Field28 As Object = Nothing, Optional ByVal Field29 As Object = Nothing, Optional ByVal Field30 As Object = Nothing,
                Optional ByRef ErrMsg As String = "", Optional ByVal ReturnType As PersonRoleContactReturn = PersonRoleContactReturn.RoleID) As Integer
            Try
                Dim PersonID As Integer = CtcPerson.CreatePersonEntity(Title, Nothing, FirstName, MiddleName, LastName, Nothing, Nothing, DisplayName)
                Return CtcPerson.CreateRoleEntity(PersonID)
            Catch ex As Exception
                ErrMsg = ex.Message
                Return 0
            End Try
        End Function

        ''' <summary>Links two roles both ways with one LinkID: RoleID_A is RelKeyAB of RoleID_B.</summary>
        Public Function RelationshipAdd(ByVal RoleID_B As Integer, ByVal RoleID_A As Integer, ByVal RelLookupID As Integer, Optional ByVal Reserved3 As Object = Nothing,
                Optional ByVal Reserved4 As Object = Nothing, Optional ByVal Reserved5 As Object = Nothing) As Boolean
            Dim Setup As DataTable = Db.Table("SELECT RelKeyAB, RelKeyBA FROM tblCtcRelationSetUp WHERE RelLookupID=@p0", RelLookupID)
            If Setup.Rows.Count = 0 OrElse RoleID_A <= 0 OrElse RoleID_B <= 0 Then Return False
            Dim LinkID As String = Guid.NewGuid().ToString("N")
            Db.NonQuery("INSERT INTO tblCtcRelationships (LinkID, RoleID_A, RoleID_B, RelKeyAB) VALUES (@p0, @p1, @p2, @p3); " &
                "INSERT INTO tblCtcRelationships (LinkID, RoleID_A, RoleID_B, RelKeyAB) VALUES (@p0, @p2, @p1, @p4)",
                LinkID, RoleID_A, RoleID_B, Setup.Rows(0)("RelKeyAB"), Setup.Rows(0)("RelKeyBA"))
            Return True
        End Function

        Public Function RelationshipRemove(ByVal LinkID As String, Optional ByVal Reserved1 As Object = Nothing) As Boolean
            Return Db.NonQuery("DELETE FROM tblCtcRelationships WHERE LinkID=@p0", LinkID) > 0
        End Function

        ''' <summary>Adds a follow-up log entry to a contact record; returns its id.</summary>
        Public Function CreateContactFollowup(ByVal RoleID As Integer, ByVal ContactID As Integer, ByVal FollowupDate As Date, ByVal FollowupType As String,
                ByVal Message As String, ByVal Medium As String, ByVal Status As String) As Integer
            Return Db.ToInt(Db.Scalar("INSERT INTO tblCtcContactFollowup (ContactID, RoleID, ContactDate, FollowupType, Message, Status) VALUES (@p0, @p1, @p2, @p3, @p4, @p5); SELECT SCOPE_IDENTITY();",
                ContactID, RoleID, FollowupDate, FollowupType, Message, Status))
        End Function

        Public Function UpdateContactFollowup(ByVal ContactFollowupID As Integer, ByVal RoleID As Integer, ByVal FollowupDate As Date, ByVal Message As String,
                ByVal Medium As String, ByVal Status As String) As Boolean
            Return Db.NonQuery("UPDATE tblCtcContactFollowup SET RoleID=@p1, ContactDate=@p2, Message=@p3 WHERE ContactFollowupID=@p0", ContactFollowupID, RoleID, FollowupDate, Message) > 0
        End Function

        Public Function DeleteContactFollowup(ByVal ContactFollowupID As Integer) As Boolean
            Return Db.NonQuery("DELETE FROM tblCtcContactFollowup WHERE ContactFollowupID=@p0", ContactFollowupID) > 0
        End Function

        ''' <summary>Creates an outgoing communication record (e-mail or SMS) and returns its ContactID.</summary>
        Public Function CreateContact2(ByVal ContactPerson As Object, ByVal Field1 As Object, ByVal Field2 As Object, ByVal Field3 As Object, ByVal TargetDate As String,
                ByVal FromAddress As String, ByVal Subject As String, ByVal Message As String, ByVal Medium As String, ByVal URL As String, ByVal Field10 As Object,
                ByVal Direction As String, ByVal Field12 As Object, ByVal RecCount As Integer, ByVal Field14 As Object, ByVal InfoID As String, ByVal FileID As String,
                ByVal Field17 As Object, ByVal Field18 As Object, ByVal OStatus As String, ByVal Template As String) As Integer
            Return Db.ToInt(Db.Scalar("INSERT INTO tblCtcContact (ContactPerson, TargetDate, FromAddress, Subject, Message, Medium, URL, Direction, RecCount, InfoID, FileID, OStatus, Category, CreatedDate, ModifiedDate) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, GETDATE(), GETDATE()); SELECT SCOPE_IDENTITY();",
                Db.ToInt(ContactPerson), CDate(TargetDate), FromAddress, Subject, Message, Medium, URL, Direction, RecCount, If(Db.ToInt(InfoID) > 0, CObj(Db.ToInt(InfoID)), Nothing),
                If(Db.ToInt(FileID) > 0, CObj(Db.ToInt(FileID)), Nothing), OStatus, Template))
        End Function

        ''' <summary>Fills in how each recipient of a contact record is reached ('F' when it cannot be).</summary>
        Public Sub UpdateContactViaCID2(ByVal ContactID As Integer, ByVal Via As String, ByRef ErrMsg As String)
            Try
                Dim Column As String = If(Via = "SMS", "R.Mobile", "COALESCE(R.Email1, R.Email2)")
                Db.NonQuery("UPDATE tblCtcContactInfo SET ContactedVia=(SELECT " & Column & " FROM tblCtcRoles R WHERE R.RoleID=tblCtcContactInfo.RoleID) " &
                    "WHERE ContactID=@p0 AND ISNULL(ContactedVia, '')=''; UPDATE tblCtcContactInfo SET Status='F' WHERE ContactID=@p0 AND ISNULL(ContactedVia, '')=''", ContactID)
            Catch ex As Exception
                ErrMsg = ex.Message
            End Try
        End Sub

        ''' <summary>The default sender of e-mail: AppSettings DefaultFromAddress and DefaultFromName.</summary>
        Public Function GetDefaultEmailSettings() As Global.EmailSettings.DefaultEmailSettings
            Return New Global.EmailSettings.DefaultEmailSettings With {
                .DefaultFromAddress = If(ConfigurationManager.AppSettings("DefaultFromAddress"), ""),
                .DefaultFromName = If(ConfigurationManager.AppSettings("DefaultFromName"), "")}
        End Function

        ''' <summary>
        ''' Sends the template file (below AppSettings TemplateDir) with each token replaced by its value.
        ''' Mail goes to the pickup folder AppSettings MailPickupDir; From may be "address|name".
        ''' </summary>
        Public Sub SendEmailFromTemplateFile(ByVal Subject As String, ByVal TemplateFile As String, ByVal Tokens() As String, ByVal Values() As String,
                ByVal Field4 As String, ByVal Field5 As String, ByVal From As String, ByVal [To] As String, ByVal CC As String, ByVal BCC As String,
                ByVal Priority As Integer, ByVal Field11 As String)
            Dim Body As String = File.ReadAllText(SitePath(ConfigurationManager.AppSettings("TemplateDir"), TemplateFile))
            For i As Integer = 0 To Math.Min(Tokens.Length, Values.Length) - 1
                Body = Body.Replace(Tokens(i), Values(i))
            Next
            Dim Sender() As String = From.Split("|"c)
            Using Message As New MailMessage With {.From = New MailAddress(Sender(0), If(Sender.Length > 1, Sender(1), "")), .Subject = Subject, .Body = Body, .IsBodyHtml = True}
                For Each Address In [To].Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                    Message.To.Add(Address.Trim())
                Next
                For Each Address In CC.Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                    Message.CC.Add(Address.Trim())
                Next
                For Each Address In BCC.Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                    Message.Bcc.Add(Address.Trim())
                Next
                Dim Pickup As String = SitePath(ConfigurationManager.AppSettings("MailPickupDir"), "")
                Directory.CreateDirectory(Pickup)
                Using Smtp As New SmtpClient With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = Pickup}
                    Smtp.Send(Message)
                End Using
            End Using
        End Sub

        ''' <summary>A folder setting (relative to the site) joined with a file name written with \.</summary>
        Friend Function SitePath(ByVal Folder As String, ByVal Name As String) As String
            Dim Root As String = If(Folder, "")
            If Not Path.IsPathRooted(Root) Then Root = Path.Combine(HttpRuntime.AppDomainAppPath, Root)
            Return Path.Combine(Root, Name.Replace("\"c, Path.DirectorySeparatorChar))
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

        ''' <summary>The person picker: a name box with the chosen RoleID in a hidden field.</summary>
        Public Class iContactPickerACTB
            Inherits WebControl
            Implements IPostBackDataHandler

            Public Property RoleID As Integer
                Get
                    Return CInt(If(ViewState("RoleID"), 0))
                End Get
                Set(ByVal value As Integer)
                    ViewState("RoleID") = value
                End Set
            End Property

            Public Property Text As String
                Get
                    Return CStr(If(ViewState("Text"), ""))
                End Get
                Set(ByVal value As String)
                    ViewState("Text") = value
                End Set
            End Property

            Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
                MyBase.OnPreRender(e)
                Page.RegisterRequiresPostBack(Me)
                If Text = "" AndAlso RoleID > 0 Then Text = CStr(If(Db.Scalar("SELECT DisplayName FROM vwCtcPRoles WHERE RoleID=@p0", RoleID), ""))
            End Sub

            Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
                writer.Write("<input type=""text"" name=""" & UniqueID & "$Text"" value=""" & HttpUtility.HtmlAttributeEncode(Text) & """ />")
                writer.Write("<input type=""hidden"" name=""" & UniqueID & """ value=""" & If(RoleID > 0, CStr(RoleID), "") & """ />")
            End Sub

            Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
                RoleID = Db.ToInt(postCollection(postDataKey))
                If postCollection(postDataKey & "$Text") IsNot Nothing Then Text = postCollection(postDataKey & "$Text")
                Return False
            End Function

            Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            End Sub
        End Class

    End Module

    ''' <summary>The person picker control of the markup.</summary>
    Public Class iContactPickerACTB
        Inherits iContact.iContactPickerACTB
    End Class

    ''' <summary>The group picker: the chosen GroupID in a hidden field, its name shown.</summary>
    Public Class iContactPickerGRTB
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property GroupID As Integer
            Get
                Return CInt(If(ViewState("GroupID"), 0))
            End Get
            Set(ByVal value As Integer)
                ViewState("GroupID") = value
            End Set
        End Property

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.WriteEncodedText(If(GroupID > 0, iCtcGroups.GetGroupName(GroupID), ""))
            writer.Write("<input type=""hidden"" name=""" & UniqueID & """ value=""" & If(GroupID > 0, CStr(GroupID), "") & """ />")
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            GroupID = Db.ToInt(postCollection(postDataKey))
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    Public Class iContactPickerTextBox
        Public Enum PickerType
            Contact
            NewContactPicker
            Attendee
            Members
        End Enum
    End Class

    ''' <summary>Persons and roles.</summary>
    Public Module CtcPerson

        Public Function CreatePersonEntity(Optional ByVal Title As String = Nothing, Optional ByVal Field1 As Object = Nothing, Optional ByVal FirstName As String = Nothing,
                Optional ByVal MiddleName As String = Nothing, Optional ByVal LastName As String = Nothing, Optional ByVal OtherName As String = Nothing,
                Optional ByVal Sex As String = Nothing, Optional ByVal DisplayName As String = Nothing) As Integer
            If String.IsNullOrEmpty(DisplayName) Then DisplayName = Trim(FirstName & " " & LastName)
            Return Db.ToInt(Db.Scalar("INSERT INTO tblCtcPersons (Title, FirstName, MiddleName, LastName, OtherName, Sex, DisplayName, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, GETDATE(), @p7, GETDATE()); SELECT SCOPE_IDENTITY();",
                Title, FirstName, MiddleName, LastName, OtherName, Sex, DisplayName, IGWebAppSecure.Main.GetCurrentLoginID()))
        End Function

        Public Function CreateRoleEntity(ByVal PersonID As Integer) As Integer
            Return Db.ToInt(Db.Scalar("INSERT INTO tblCtcRoles (PersonID, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) VALUES (@p0, @p1, GETDATE(), @p1, GETDATE()); SELECT SCOPE_IDENTITY();",
                PersonID, IGWebAppSecure.Main.GetCurrentLoginID()))
        End Function

    End Module

    ''' <summary>What a login may do with a person (dbo.fnCtc_CanAccessPersonID).</summary>
    Public Module FieldPermissions

        Public Enum Permission
            CanView = 1
            CanEdit = 2
            CanDelete = 3
        End Enum

        Public Function CanAccessPerson(ByVal LoginID As Integer, ByVal PersonID As Integer, ByVal Permission As Permission) As Boolean
            Return Db.ToInt(Db.Scalar("SELECT dbo.fnCtc_CanAccessPersonID(@p0, @p1, @p2)", LoginID, PersonID, CInt(Permission))) = 1
        End Function

    End Module

    ''' <summary>Only imported by the module's files.</summary>
    Public Module Attendance
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module cFieldDB_Interface
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module formData
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module iContactDataHelper
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modData
    End Module

End Namespace

Namespace iContact.Main
    Public Module MainModule
        Public Function GetCurrentPersonID() As Integer
            Return Global.iContact.iContact.GetCurrentPersonID()
        End Function
    End Module
End Namespace

Namespace EmailSettings
    Public Class DefaultEmailSettings
        Public Property DefaultFromAddress As String
        Public Property DefaultFromName As String
    End Class
End Namespace
