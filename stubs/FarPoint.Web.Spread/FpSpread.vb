' Stand-in for FarPoint's Spread for ASP.NET (FarPoint.Web.Spread): shows its active sheet as an
' HTML table, raises UpdateCommand when the page posts back to it, and sends the sheet as an
' Excel download (written with NPOI).
Imports System.Web
Imports NPOI.HSSF.UserModel

Namespace FarPoint.Excel
    <Flags>
    Public Enum ExcelSaveFlags
        NoFlagsSet = 0
        SaveAsViewed = 1
    End Enum
End Namespace

Namespace FarPoint.Web.Spread.Model
    ''' <summary>Only imported by the module's files.</summary>
    Public Module Model
    End Module
End Namespace

Namespace FarPoint.Web.Spread

    Public Class RowHeader
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>A sheet: its data, one column per data column with the column's Caption as header.</summary>
    Public Class SheetView
        Public Property DataSource As DataTable
        Public Property DefaultRowHeight As Integer = 20
        Public ReadOnly Property RowHeader As New RowHeader
    End Class

    Public Class SpreadCommandEventArgs
        Inherits CommandEventArgs
        Public Property Handled As Boolean

        Public Sub New(ByVal CommandName As String, ByVal Argument As Object)
            MyBase.New(CommandName, Argument)
        End Sub
    End Class

    Public Class FpSpread
        Inherits WebControl
        Implements IPostBackEventHandler

        Private ReadOnly _Sheet As New SheetView

        Public Event UpdateCommand(ByVal sender As Object, ByVal e As SpreadCommandEventArgs)

        Public ReadOnly Property ActiveSheetView As SheetView
            Get
                Return _Sheet
            End Get
        End Property

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), _Sheet.DataSource)
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim State As Pair = CType(savedState, Pair)
            MyBase.LoadViewState(State.First)
            _Sheet.DataSource = CType(State.Second, DataTable)
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Table
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim Data As DataTable = _Sheet.DataSource
            If Data Is Nothing Then Return
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            If _Sheet.RowHeader.Visible Then writer.Write("<th></th>")
            For Each C As DataColumn In Data.Columns
                writer.RenderBeginTag(HtmlTextWriterTag.Th)
                writer.WriteEncodedText(C.Caption)
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
            For r As Integer = 0 To Data.Rows.Count - 1
                writer.AddStyleAttribute(HtmlTextWriterStyle.Height, _Sheet.DefaultRowHeight & "px")
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                If _Sheet.RowHeader.Visible Then writer.Write("<th>" & (r + 1) & "</th>")
                For Each C As DataColumn In Data.Columns
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    writer.WriteEncodedText(Convert.ToString(Data.Rows(r)(C)))
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            Next
        End Sub

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            ' Every postback argument raises UpdateCommand here, with the command name "Update".
            ' FarPoint's Spread tells its commands apart and raises UpdateCommand only for an
            ' update.
            RaiseEvent UpdateCommand(Me, New SpreadCommandEventArgs("Update", eventArgument))
        End Sub

        ''' <summary>Sends the sheet as an Excel workbook download named FileName.</summary>
        Public Function SaveExcelToResponse(ByVal FileName As String, ByVal Flags As Global.FarPoint.Excel.ExcelSaveFlags) As Boolean
            Dim Data As DataTable = If(_Sheet.DataSource, New DataTable)
            Dim Book As New HSSFWorkbook
            Dim Sheet = Book.CreateSheet("Sheet1")
            Dim Header = Sheet.CreateRow(0)
            For c As Integer = 0 To Data.Columns.Count - 1
                Header.CreateCell(c).SetCellValue(Data.Columns(c).Caption)
            Next
            For r As Integer = 0 To Data.Rows.Count - 1
                Dim Row = Sheet.CreateRow(r + 1)
                For c As Integer = 0 To Data.Columns.Count - 1
                    ' Every cell is written as text and Flags has no effect in this stub. In
                    ' FarPoint's Spread, SaveAsViewed saves the sheet as it is displayed.
                    Row.CreateCell(c).SetCellValue(Convert.ToString(Data.Rows(r)(c)))
                Next
            Next
            Dim Response As HttpResponse = HttpContext.Current.Response
            Response.Clear()
            Response.ContentType = "application/vnd.ms-excel"
            Response.AddHeader("Content-Disposition", "attachment; filename=" & FileName)
            Book.Write(Response.OutputStream)
            Response.End()
            Return True
        End Function

    End Class

End Namespace
