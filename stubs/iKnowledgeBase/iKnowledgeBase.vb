' Stand-in for the maker's knowledge base library (iKnowledgeBase): documents ("nuggets") kept in
' the folder AppSettings KBDir as KBDir/<InfoID>/<version>/<FileID>_<name>, and the editor control
' that attaches a file to one.
Imports System.Configuration
Imports System.IO
Imports System.Web

Namespace iKnowledgeBase

    Public Class KBAPI

        Friend Shared Function Folder(ByVal InfoID As Integer) As String
            Dim Root As String = If(ConfigurationManager.AppSettings("KBDir"), "App_Data/KB")
            If Not Path.IsPathRooted(Root) Then Root = Path.Combine(HttpRuntime.AppDomainAppPath, Root)
            Return Path.Combine(Root, CStr(InfoID))
        End Function

        Friend Shared Function NextID(ByVal Parent As String) As Integer
            Directory.CreateDirectory(Parent)
            Dim Used = Directory.GetFileSystemEntries(Parent).Select(Function(P) Val(Path.GetFileName(P).Split("_"c)(0)))
            Return CInt(Used.DefaultIfEmpty(0).Max()) + 1
        End Function

        ''' <summary>Copies a nugget with its files to a new one; NewInfoID and Version get its id and version.</summary>
        Public Shared Function CloneNugget(ByVal SourceInfoID As Integer, ByRef NewInfoID As Integer, ByRef Version As String, ByRef ErrMsg As String) As Boolean
            Dim Source As String = Folder(SourceInfoID)
            If Not Directory.Exists(Source) Then
                ErrMsg = "Document " & SourceInfoID & " does not exist"
                Return False
            End If
            NewInfoID = NextID(Path.GetDirectoryName(Source))
            For Each F In Directory.GetFiles(Source, "*", SearchOption.AllDirectories)
                Dim Target As String = Path.Combine(Folder(NewInfoID), F.Substring(Source.Length + 1))
                Directory.CreateDirectory(Path.GetDirectoryName(Target))
                File.Copy(F, Target)
            Next
            Directory.CreateDirectory(Folder(NewInfoID))
            Version = GetLatestVersion(NewInfoID)
            Return True
        End Function

        ''' <summary>The highest version of a nugget, "1" when it has none yet.</summary>
        Public Shared Function GetLatestVersion(ByVal InfoID As Integer) As String
            If Not Directory.Exists(Folder(InfoID)) Then Return "1"
            Return CStr(Directory.GetDirectories(Folder(InfoID)).Select(Function(D) CInt(Val(Path.GetFileName(D)))).DefaultIfEmpty(1).Max())
        End Function

        ''' <summary>Deletes the files of every version of a nugget.</summary>
        Public Shared Function DelAllVerFiles(ByVal InfoID As Integer, ByVal Version As String, ByRef ErrMsg As String) As Boolean
            Try
                If Directory.Exists(Folder(InfoID)) Then
                    For Each D In Directory.GetDirectories(Folder(InfoID))
                        Directory.Delete(D, True)
                    Next
                End If
                Return True
            Catch ex As IOException
                ErrMsg = ex.Message
                Return False
            End Try
        End Function

    End Class

    ''' <summary>An editor with a file attachment: a posted file is saved to the nugget InfoID as FileID.</summary>
    Public Class RichTextAttachFile
        Inherits WebControl

        Public Event OnFileSaved(ByVal sender As Object, ByVal e As EventArgs)

        Public Property InfoID As Integer
            Get
                Return CInt(If(ViewState("InfoID"), 0))
            End Get
            Set(ByVal value As Integer)
                ViewState("InfoID") = value
            End Set
        End Property

        Public Property FileID As Integer
            Get
                Return CInt(If(ViewState("FileID"), -1))
            End Get
            Set(ByVal value As Integer)
                ViewState("FileID") = value
            End Set
        End Property

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Dim Posted As HttpPostedFile = If(Page.IsPostBack, Page.Request.Files(UniqueID), Nothing)
            If Posted Is Nothing OrElse Posted.ContentLength = 0 Then Return
            If InfoID <= 0 Then InfoID = KBAPI.NextID(Path.GetDirectoryName(KBAPI.Folder(1)))
            Dim VersionFolder As String = Path.Combine(KBAPI.Folder(InfoID), KBAPI.GetLatestVersion(InfoID))
            FileID = KBAPI.NextID(VersionFolder)
            Posted.SaveAs(Path.Combine(VersionFolder, FileID & "_" & Path.GetFileName(Posted.FileName)))
            RaiseEvent OnFileSaved(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.Write("<input type=""file"" name=""" & UniqueID & """ />")
            If FileID > -1 Then writer.Write(" <span>File " & FileID & " attached</span>")
        End Sub
    End Class

    Public Module modKB
        ''' <summary>AppSettings KBEmailEmbed: "1" embeds a document into e-mails rather than linking it.</summary>
        Public ReadOnly Property EmailEmbed As Boolean
            Get
                Return ConfigurationManager.AppSettings("KBEmailEmbed") = "1"
            End Get
        End Property
    End Module

    ''' <summary>Only imported by the module's files.</summary>
    Public Module modPublic
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modDataStd
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module KBCommon
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module cWikiMedia
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module cWikiDB_Interface
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module iKnowledgeBase
    End Module

End Namespace
