' Stand-in for the maker's BizCubeMain library: template files, CSV and XLSX downloads (NPOI), the
' configured grid columns, and report requests. Crystal Reports is a renderer that is not rebuilt:
' a report request answers with the stand-in viewer CrystalReportViewer.ashx (ReportViewerHandler),
' which names the report, its output format and its parameters.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Web
Imports NPOI.XSSF.UserModel

Namespace BizCubeMain

    Public Module PrintMain

        Public Enum CrystalOutputFormat
            NotSet = 0
            PDF = 1
            HTML4 = 2
        End Enum

        ''' <summary>The URL of the viewer for ReportID; callers append "&amp;@Param=value" pairs.</summary>
        Public Function CrytalReport_Request(ByVal ReportID As String, ByVal OutputFormat As CrystalOutputFormat, Optional ByVal Params As String = "", Optional ByRef ErrMsg As String = "") As String
            Return "CrystalReportViewer.ashx?RID=" & HttpUtility.UrlEncode(ReportID) & "&Format=" & OutputFormat.ToString() & If(Params <> "", "&Params=" & HttpUtility.UrlEncode(Params), "")
        End Function

        ''' <summary>An HTML page naming the report, its three parameters and the session's recipient filter.</summary>
        Public Function RequestGenReport(ByVal ReportID As String, ByVal ConnStr As String, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String,
                ByVal Flag5 As Boolean, ByVal Flag6 As Boolean, ByVal Flag7 As Boolean, ByRef PrinterName As String, ByVal Flag9 As Boolean, ByRef ErrMsg As String) As String
            Dim Session = HttpContext.Current.Session
            Return "<html><body><h1>Report " & HttpUtility.HtmlEncode(ReportID) & "</h1><ul><li>Param1: " & HttpUtility.HtmlEncode(Param1) &
                "</li><li>Param2: " & HttpUtility.HtmlEncode(Param2) & "</li><li>Param3: " & HttpUtility.HtmlEncode(Param3) &
                "</li><li>Recipients: " & HttpUtility.HtmlEncode(Convert.ToString(If(Session Is Nothing, "", Session("RecipientString")))) & "</li></ul></body></html>"
        End Function

    End Module

    ''' <summary>The stand-in report viewer: the report id, output format and every parameter of the request.</summary>
    Public Class ReportViewerHandler
        Implements IHttpHandler

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim Q = context.Request.QueryString
            Dim Html As New StringBuilder("<html><body><h1>Report " & HttpUtility.HtmlEncode(Q("RID")) & "</h1><p>Format: " & HttpUtility.HtmlEncode(Q("Format")) & "</p><ul>")
            For Each Key As String In Q.AllKeys.Where(Function(K) K <> "RID" AndAlso K <> "Format")
                Html.Append("<li>" & HttpUtility.HtmlEncode(Key) & " = " & HttpUtility.HtmlEncode(Q(Key)) & "</li>")
            Next
            context.Response.ContentType = "text/html"
            context.Response.Write(Html.Append("</ul></body></html>").ToString())
        End Sub

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property
    End Class

    Public Module modMain

        ''' <summary>The text of a template file below AppSettings TemplateDir with each token replaced.</summary>
        Public Function GetFileTextAndProcessTokens(ByVal RelPath As String, ByVal Tokens() As String, ByVal Values() As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String) As String
            Dim Root As String = If(ConfigurationManager.AppSettings("TemplateDir"), "")
            If Not Path.IsPathRooted(Root) Then Root = Path.Combine(HttpRuntime.AppDomainAppPath, Root)
            Dim Text As String = File.ReadAllText(Path.Combine(Root, RelPath.Replace("\"c, Path.DirectorySeparatorChar)))
            For i As Integer = 0 To Math.Min(Tokens.Length, Values.Length) - 1
                Text = Text.Replace(Tokens(i), Values(i))
            Next
            Return Text
        End Function

        Private Sub SendFile(ByVal FileName As String, ByVal ContentType As String, ByVal Write As Action(Of Stream))
            Dim Response As HttpResponse = HttpContext.Current.Response
            Response.Clear()
            Response.ContentType = ContentType
            Response.AddHeader("Content-Disposition", "attachment; filename=""" & FileName & """")
            Write(Response.OutputStream)
            Response.End()
        End Sub

        ''' <summary>Sends the tables as an .xlsx download, one sheet a table.</summary>
        Public Sub mSendXLSX(ByVal Data As DataSet, ByVal FileName As String)
            Dim Book As New XSSFWorkbook
            For Each Table As DataTable In Data.Tables
                Dim Sheet = Book.CreateSheet(If(Table.TableName = "", "Sheet" & (Book.NumberOfSheets + 1), Table.TableName))
                Dim Header = Sheet.CreateRow(0)
                For c As Integer = 0 To Table.Columns.Count - 1
                    Header.CreateCell(c).SetCellValue(Table.Columns(c).ColumnName)
                Next
                For r As Integer = 0 To Table.Rows.Count - 1
                    Dim Row = Sheet.CreateRow(r + 1)
                    For c As Integer = 0 To Table.Columns.Count - 1
                        Dim V As Object = Table.Rows(r)(c)
                        If TypeOf V Is Integer OrElse TypeOf V Is Decimal OrElse TypeOf V Is Double OrElse TypeOf V Is Long Then
                            Row.CreateCell(c).SetCellValue(Convert.ToDouble(V))
                        Else
                            Row.CreateCell(c).SetCellValue(Convert.ToString(V))
                        End If
                    Next
                Next
            Next
            If Not FileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then FileName &= ".xlsx"
            SendFile(FileName, "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", Sub(S) Book.Write(S))
        End Sub

        Public Sub mSendXLSX(ByVal Data As DataTable, ByVal FileName As String)
            Dim DS As New DataSet
            DS.Tables.Add(Data.Copy())
            mSendXLSX(DS, FileName)
        End Sub

        ''' <summary>Sends the table as a CSV download, with a header row when Header.</summary>
        Public Sub mSendCSV(ByVal Table As DataTable, ByVal FileName As String, ByVal Header As Boolean)
            Dim Quote As Func(Of Object, String) = Function(V) """" & Convert.ToString(V).Replace("""", """""") & """"
            Dim CSV As New StringBuilder
            If Header Then CSV.AppendLine(String.Join(",", Table.Columns.Cast(Of DataColumn)().Select(Function(C) Quote(C.ColumnName))))
            For Each Row As DataRow In Table.Rows
                CSV.AppendLine(String.Join(",", Row.ItemArray.Select(Quote)))
            Next
            SendFile(FileName, "text/csv", Sub(S)
                                                Dim Bytes As Byte() = Encoding.UTF8.GetBytes(CSV.ToString())
                                                S.Write(Bytes, 0, Bytes.Length)
                                            End Sub)
        End Sub

    End Module

    Public Module modPageHelper
        Public Function EncodeJsString(ByVal Text As String) As String
            Return HttpUtility.JavaScriptStringEncode(Text)
        End Function
    End Module

    Public Module modMainTblCols
        ''' <summary>The select list of a grid view "Module.View", from its rows in tblModuleTableCols.</summary>
        Public Function GetModuleSlickGridColNames(ByVal ModuleView As String) As String
            Dim Parts() As String = ModuleView.Split("."c)
            Dim Names As New List(Of String)
            Using Cnn As New SqlConnection(ConfigurationManager.AppSettings("iContact_ConnStr")),
                    Cmd As New SqlCommand("SELECT ColName FROM tblModuleTableCols WHERE ModuleName=@p0 AND ViewName=@p1 ORDER BY DispOrder", Cnn)
                Cmd.Parameters.AddWithValue("@p0", Parts(0))
                Cmd.Parameters.AddWithValue("@p1", Parts(Parts.Length - 1))
                Cnn.Open()
                Using R = Cmd.ExecuteReader()
                    While R.Read()
                        Names.Add(R.GetString(0))
                    End While
                End Using
            End Using
            Return String.Join(", ", Names)
        End Function
    End Module

    ''' <summary>Only imported by the module's files.</summary>
    Public Module bizRecord
    End Module

End Namespace

Namespace BizCubeMain.ctcModule
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modTemplate
    End Module
End Namespace
