Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web

''' <summary>
''' Data access of the module: value helpers, SQL literals and the ExecSQL* calls over SqlClient
''' with the connection string AppSettings("iContact_ConnStr").
''' </summary>
Public Module modData

    Public Enum DBType
        DBString
        DBStringN
        DBNumeric
        DBDate
        DBDateTime
        DBShortDateTime
        DBFunction
    End Enum

    Public Function NZInt(ByVal Value As Object, Optional ByVal DefaultValue As Integer = 0) As Integer
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Try
            Return CInt(Value)
        Catch ex As OverflowException
            Return DefaultValue
        End Try
    End Function

    Public Function NZStr(ByVal Value As Object, Optional ByVal DefaultValue As String = "") As String
        If IsNothing(Value) OrElse IsDBNull(Value) Then Return DefaultValue
        Return CStr(Value)
    End Function

    Public Function NZDate(ByVal Value As Object, ByVal DefaultValue As Date) As Date
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsDate(Value) Then Return DefaultValue
        Return CDate(Value)
    End Function

    Public Function NZDbl(ByVal Value As Object, Optional ByVal DefaultValue As Double = 0) As Double
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Return CDbl(Value)
    End Function

    Public Function NZDec(ByVal Value As Object, Optional ByVal DefaultValue As Decimal = 0D) As Decimal
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Return CDec(Value)
    End Function

    Public Function NZBool(ByVal Value As Object, Optional ByVal DefaultValue As Boolean = False) As Boolean
        If IsNothing(Value) OrElse IsDBNull(Value) Then Return DefaultValue
        Try
            Return CBool(Value)
        Catch ex As InvalidCastException
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' A SQL literal of Value for DataType, as the page copy SQLQuotes2 writes it: N'O''Neil',
    ''' dates as 'd MMM yyyy[ HH:mm[:ss.fff]]', NULL for a missing date or number.
    ''' </summary>
    Public Function SQLQuotes(ByVal Value As Object, Optional ByVal DataType As DBType = DBType.DBStringN) As String
        Dim Text As String
        Select Case DataType
            Case DBType.DBFunction
                Return NZStr(Value)
            Case DBType.DBString, DBType.DBStringN
                Text = NZStr(Value)
                For Each Pair In {"145'", "146'", "147""", "148""", "149o", "150-"}
                    Text = Replace(Text, Chr(CInt(Left(Pair, 3))), Mid(Pair, 4))
                Next
                Return IIf(DataType = DBType.DBStringN, "N'", "'") & Replace(Text, "'", "''") & "'"
            Case DBType.DBDate, DBType.DBDateTime, DBType.DBShortDateTime
                If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsDate(Value) Then Return "NULL"
                Dim Style As String = "d MMM yyyy"
                If DataType = DBType.DBDateTime Then Style &= " HH:mm:ss.fff"
                If DataType = DBType.DBShortDateTime Then Style &= " HH:mm"
                Return "'" & CDate(Value).ToString(Style, System.Globalization.CultureInfo.InvariantCulture) & "'"
            Case DBType.DBNumeric
                If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return "NULL"
                Return Replace(CStr(Value), "'", "")
        End Select
        Return ""
    End Function

    ''' <summary>Appends a column and its quoted value to an INSERT being built.</summary>
    Public Sub AddInsertField(ByRef SQLHead As String, ByRef SQLValues As String, ByVal Data As Object, ByVal ColumnName As String, ByVal DataType As DBType)
        SQLHead &= "," & ColumnName
        SQLValues &= "," & SQLQuotes(Data, DataType)
    End Sub

    ''' <summary>
    ''' A caller's text made safe to splice into SQL as a name (a procedure, an alias, a sort
    ''' column): letters, digits, _ and spaces only, at most MaxLen long, in [ ] when Bracket.
    ''' </summary>
    Public Function SanitizeField(ByVal FieldName As Object, Optional ByVal MaxLen As Integer = 128, Optional ByVal Bracket As Boolean = False) As String
        Dim Name As String = New String(NZStr(FieldName).Where(Function(C) Char.IsLetterOrDigit(C) OrElse C = "_"c OrElse C = " "c).ToArray()).Trim()
        If Name.Length > MaxLen Then Name = Name.Substring(0, MaxLen)
        Return If(Bracket, "[" & Name & "]", Name)
    End Function

    Private Function OpenConnection() As SqlConnection
        Dim Cnn As New SqlConnection(ConfigurationManager.AppSettings("iContact_ConnStr"))
        Cnn.Open()
        Return Cnn
    End Function

    Private Function ReportError(ByVal SQL As String, ByVal ex As Exception, ByVal ThrowOnError As Boolean, ByRef ErrMsg As String) As Integer
        ErrMsg = ex.Message
        modLogging.Log("iEventAtt", "SQL error: " & ex.Message & vbCrLf & SQL, modLogging.SeverityLvl.ErrorNotify)
        If ThrowOnError Then Throw ex
        Return -1
    End Function

    ''' <summary>Fills Result with the first result set and returns its row count (-1 on error).</summary>
    Public Function ExecSQLDR(ByVal SQL As String, ByRef Result As DataTable, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Integer
        Dim DS As DataSet = Nothing
        Dim Count As Integer = ExecSQLDR(SQL, DS, TimeOut, ThrowOnError, ErrMsg)
        Result = If(DS IsNot Nothing AndAlso DS.Tables.Count > 0, DS.Tables(0), New DataTable)
        Return Count
    End Function

    ''' <summary>Fills Result with every result set and returns the first one's row count (-1 on error).</summary>
    Public Function ExecSQLDR(ByVal SQL As String, ByRef Result As DataSet, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Integer
        Result = New DataSet
        Try
            Using Cnn = OpenConnection(), Cmd As New SqlCommand(SQL, Cnn)
                Cmd.CommandTimeout = TimeOut
                Using Adapter As New SqlDataAdapter(Cmd)
                    Adapter.Fill(Result)
                End Using
            End Using
            Return If(Result.Tables.Count > 0, Result.Tables(0).Rows.Count, 0)
        Catch ex As Exception
            Return ReportError(SQL, ex, ThrowOnError, ErrMsg)
        End Try
    End Function

    ''' <summary>Runs SQL and returns the rows it affected (-1 on error).</summary>
    Public Function ExecSQLNonQuery(ByVal SQL As String, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Integer
        Try
            Using Cnn = OpenConnection(), Cmd As New SqlCommand(SQL, Cnn)
                Cmd.CommandTimeout = TimeOut
                Return Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Return ReportError(SQL, ex, ThrowOnError, ErrMsg)
        End Try
    End Function

    ''' <summary>The first column of the first row, Nothing when there is none or on error.</summary>
    Public Function ExecSQLScalar(ByVal SQL As String, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Object
        Try
            Using Cnn = OpenConnection(), Cmd As New SqlCommand(SQL, Cnn)
                Cmd.CommandTimeout = TimeOut
                Return Cmd.ExecuteScalar()
            End Using
        Catch ex As Exception
            ReportError(SQL, ex, ThrowOnError, ErrMsg)
            Return Nothing
        End Try
    End Function

    ' ---------------------------------------------------------------------------------------
    ' Form mapping (PG_ helpers). A control takes part when its markup carries these attributes:
    '   PG="Person,pRoles"  the groups it belongs to ("" for a control in no named group: PG="")
    '   PGField="FirstName" its column in the group's table or view
    '   PGType="Numeric"    how its value is quoted: String, StringN, Numeric, Date, DateTime
    '                       (default: Numeric for CheckBox/RadioButton and the pickers, Date or
    '                       DateTime for the date pickers, StringN for the rest)
    '   PGLookup="Sex"      for a list: the tblCtcLookup category its items come from
    '   PGValue='<%# ... %>' for a list: the value to select once the page is data bound
    ' ---------------------------------------------------------------------------------------

    Private Iterator Function PGControls(ByVal Controls As ControlCollection) As IEnumerable(Of Control)
        For Each C As Control In Controls
            Dim Attributes As AttributeCollection = PGAttributes(C)
            If Attributes IsNot Nothing AndAlso (Attributes("PG") IsNot Nothing OrElse Attributes("PGLookup") IsNot Nothing OrElse Attributes("PGValue") IsNot Nothing) Then Yield C
            If C.HasControls() Then
                For Each Child In PGControls(C.Controls)
                    Yield Child
                Next
            End If
        Next
    End Function

    Private Function PGAttributes(ByVal C As Control) As AttributeCollection
        If TypeOf C Is WebControl Then Return CType(C, WebControl).Attributes
        If TypeOf C Is System.Web.UI.HtmlControls.HtmlControl Then Return CType(C, System.Web.UI.HtmlControls.HtmlControl).Attributes
        Return Nothing
    End Function

    ''' <summary>The controls of Group that are bound to a column, with their columns.</summary>
    Private Function PGFields(ByVal Controls As ControlCollection, ByVal Group As String) As List(Of KeyValuePair(Of String, Control))
        Dim Fields As New List(Of KeyValuePair(Of String, Control))
        For Each C In PGControls(Controls)
            Dim A As AttributeCollection = PGAttributes(C)
            If A("PG") Is Nothing OrElse NZStr(A("PGField")) = "" Then Continue For
            Dim Groups = A("PG").Split(","c).Select(Function(G) G.Trim())
            If Groups.Any(Function(G) String.Equals(G, Group, StringComparison.OrdinalIgnoreCase)) AndAlso
                    Not Fields.Any(Function(F) String.Equals(F.Key, A("PGField"), StringComparison.OrdinalIgnoreCase)) Then
                Fields.Add(New KeyValuePair(Of String, Control)(A("PGField"), C))
            End If
        Next
        Return Fields
    End Function

    ''' <summary>A control's posted value as a SQL literal.</summary>
    Private Function PGValue(ByVal C As Control) As String
        Dim Value As Object
        Dim Kind As DBType = DBType.DBStringN
        Select Case True
            Case TypeOf C Is Telerik.Web.UI.RadDatePicker
                Value = CType(C, Telerik.Web.UI.RadDatePicker).DbSelectedDate
                Kind = If(TypeOf C Is Telerik.Web.UI.RadDateTimePicker, DBType.DBDateTime, DBType.DBDate)
            Case TypeOf C Is Telerik.Web.UI.RadComboBox
                Dim Combo = CType(C, Telerik.Web.UI.RadComboBox)
                Value = If(Combo.SelectedValue <> "", Combo.SelectedValue, Combo.Text)
            Case TypeOf C Is iContact.iContact.iContactPickerACTB
                Value = CType(C, iContact.iContact.iContactPickerACTB).RoleID
                Kind = DBType.DBNumeric
            Case TypeOf C Is iContact.iContactPickerGRTB
                Value = CType(C, iContact.iContactPickerGRTB).GroupID
                Kind = DBType.DBNumeric
            Case TypeOf C Is CheckBoxList
                Value = String.Join(";", CType(C, CheckBoxList).Items.Cast(Of ListItem)().Where(Function(I) I.Selected).Select(Function(I) I.Value))
            Case TypeOf C Is ListControl
                Value = CType(C, ListControl).SelectedValue
            Case TypeOf C Is CheckBox
                Value = If(CType(C, CheckBox).Checked, 1, 0)
                Kind = DBType.DBNumeric
            Case TypeOf C Is HiddenField
                Value = CType(C, HiddenField).Value
            Case TypeOf C Is System.Web.UI.HtmlControls.HtmlInputControl
                Value = CType(C, System.Web.UI.HtmlControls.HtmlInputControl).Value
            Case TypeOf C Is ITextControl
                Value = CType(C, ITextControl).Text
            Case Else
                Value = Nothing
        End Select
        Dim Declared As String = NZStr(PGAttributes(C)("PGType"))
        If Declared <> "" Then Kind = CType([Enum].Parse(GetType(DBType), "DB" & Declared, True), DBType)
        Return SQLQuotes(Value, Kind)
    End Function

    Private Function PGColumns(ByVal Fields As List(Of KeyValuePair(Of String, Control)), ByVal ExtraCols As String) As String
        Dim Cols = Fields.Select(Function(F) F.Key).ToList()
        If NZStr(ExtraCols) <> "" Then Cols.Add(ExtraCols)
        Return If(Cols.Count = 0, "*", String.Join(",", Cols))
    End Function

    ''' <summary>SELECT of the columns of Group's controls (and ExtraCols) from Table WHERE Where.</summary>
    Public Function PG_GetSelectSQL(ByVal Controls As ControlCollection, ByVal Group As String, ByVal Table As String, ByVal Where As String, Optional ByVal ExtraCols As String = "") As String
        Return "SELECT " & PGColumns(PGFields(Controls, Group), ExtraCols) & " FROM " & Table & " WHERE " & Where
    End Function

    Public Function PG_GetSelectDataTable(ByVal Controls As ControlCollection, ByVal Group As String, ByVal Table As String, ByVal Where As String, ByVal ExtraCols As String) As DataTable
        Dim Result As DataTable = Nothing
        ExecSQLDR(PG_GetSelectSQL(Controls, Group, Table, Where, ExtraCols), Result)
        Return Result
    End Function

    ''' <summary>UPDATE of Table setting Group's columns from their controls (and ExtraSet), "" when there is nothing to set.</summary>
    Public Function PG_GetUpdateSQL(ByVal Controls As ControlCollection, ByVal Group As String, ByVal Table As String, ByVal Where As String, Optional ByVal Reserved As String = "", Optional ByVal ExtraSet As String = "") As String
        ' A column that ExtraSet also sets takes ExtraSet's value.
        Dim Extra = Text.RegularExpressions.Regex.Matches(NZStr(ExtraSet), "(?:^|,)\s*(\w+)\s*=").Cast(Of Text.RegularExpressions.Match)().Select(Function(M) M.Groups(1).Value)
        Dim Sets = PGFields(Controls, Group).Where(Function(F) Not Extra.Contains(F.Key, StringComparer.OrdinalIgnoreCase)).Select(Function(F) F.Key & "=" & PGValue(F.Value)).ToList()
        If NZStr(ExtraSet).Trim().TrimEnd(","c) <> "" Then Sets.Add(ExtraSet.Trim().TrimEnd(","c))
        If Sets.Count = 0 Then Return ""
        Return "UPDATE " & Table & " SET " & String.Join(",", Sets) & " WHERE " & Where
    End Function

    ''' <summary>INSERT into Table of Group's columns from their controls, then ExtraCols with ExtraVals.</summary>
    Public Function PG_GetInsertSQL(ByVal Controls As ControlCollection, ByVal Group As String, ByVal Table As String, ByVal ExtraCols As String, ByVal ExtraVals As String) As String
        ' A column that ExtraCols also names takes ExtraVals' value.
        Dim Extra = NZStr(ExtraCols).Split(","c).Select(Function(C) C.Trim())
        Dim Fields = PGFields(Controls, Group).Where(Function(F) Not Extra.Contains(F.Key, StringComparer.OrdinalIgnoreCase)).ToList()
        Dim Cols = Fields.Select(Function(F) F.Key).ToList()
        Dim Vals = Fields.Select(Function(F) PGValue(F.Value)).ToList()
        If NZStr(ExtraCols) <> "" Then Cols.Add(ExtraCols) : Vals.Add(ExtraVals)
        Return "INSERT INTO " & Table & " (" & String.Join(",", Cols) & ") VALUES (" & String.Join(",", Vals) & ")"
    End Function

    ''' <summary>Fills every list that names a PGLookup category and has no items yet.</summary>
    Public Sub PG_PopulateListItems(ByVal Controls As ControlCollection)
        For Each C In PGControls(Controls)
            If NZStr(PGAttributes(C)("PGLookup")) <> "" Then PG_TryPopulateList(C)
        Next
    End Sub

    ''' <summary>Fills a list (ListControl or RadComboBox) from its PGLookup category, keeping items it already has.</summary>
    Public Function PG_TryPopulateList(ByVal List As Control) As Boolean
        Dim Category As String = NZStr(PGAttributes(List)("PGLookup"))
        If Category = "" Then Return False
        Dim Lookup As DataTable = QueryTable("SELECT LookupKey, Description FROM tblCtcLookup WHERE LookupCat=@p0 ORDER BY DispOrder, Description", Category)
        For Each Row As DataRow In Lookup.Rows
            If TypeOf List Is ListControl Then
                Dim Items As ListItemCollection = CType(List, ListControl).Items
                If Items.FindByValue(NZStr(Row("LookupKey"))) Is Nothing Then Items.Add(New ListItem(NZStr(Row("Description")), NZStr(Row("LookupKey"))))
            ElseIf TypeOf List Is Telerik.Web.UI.RadComboBox Then
                Dim Items = CType(List, Telerik.Web.UI.RadComboBox).Items
                If Items.FindItemIndexByValue(NZStr(Row("LookupKey"))) < 0 Then Items.Add(New Telerik.Web.UI.RadComboBoxItem(NZStr(Row("Description")), NZStr(Row("LookupKey"))))
            End If
        Next
        Return True
    End Function

    ''' <summary>Selects in every list the value its PGValue attribute got when the page was data bound.</summary>
    Public Sub PG_TryAssignListItems(ByVal Controls As ControlCollection)
        For Each C In PGControls(Controls)
            Dim Value As String = PGAttributes(C)("PGValue")
            If Value Is Nothing Then Continue For
            If TypeOf C Is CheckBoxList Then
                Dim Values = Value.Split(";"c)
                For Each Item As ListItem In CType(C, CheckBoxList).Items
                    Item.Selected = Values.Contains(Item.Value)
                Next
            ElseIf TypeOf C Is ListControl Then
                AssignDDL(Value, CType(C, ListControl))
            ElseIf TypeOf C Is Telerik.Web.UI.RadComboBox Then
                Dim Combo = CType(C, Telerik.Web.UI.RadComboBox)
                If Combo.FindItemIndexByValue(Value) >= 0 Then Combo.SelectedValue = Value Else Combo.Text = Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects the item of List whose value (or else text) is Value, ignoring case when IgnoreCase;
    ''' when none has it and AddIfMissing, inserts one (text NewText or Value) at Position and selects it.
    ''' Returns whether an item is now selected for Value.
    ''' </summary>
    Public Function AssignDDL(ByVal Value As Object, ByVal List As ListControl, Optional ByVal AddIfMissing As Boolean = False, Optional ByVal NewText As String = "", Optional ByVal Position As Integer = 0, Optional ByVal IgnoreCase As Boolean = True) As Boolean
        Dim Text As String = NZStr(Value)
        Dim Comparison As StringComparison = If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        Dim Found As ListItem = List.Items.Cast(Of ListItem)().FirstOrDefault(Function(I) String.Equals(I.Value, Text, Comparison))
        If Found Is Nothing Then Found = List.Items.Cast(Of ListItem)().FirstOrDefault(Function(I) String.Equals(I.Text, Text, Comparison))
        If Found Is Nothing AndAlso AddIfMissing AndAlso Text <> "" Then
            Found = New ListItem(If(NewText <> "", NewText, Text), Text)
            List.Items.Insert(Math.Min(Math.Max(Position, 0), List.Items.Count), Found)
        End If
        If Found Is Nothing Then Return False
        List.ClearSelection()
        Found.Selected = True
        Return True
    End Function

    ''' <summary>
    ''' The columns of a module view ("Asm", "Edit") from tblModuleTableCols: dtCols gets its rows
    ''' (ColName, Caption, UpdateDBType, Editable, KeyCol) and Cols the select list.
    ''' </summary>
    Public Sub GetModuleTableColsAndNames(ByRef dtCols As DataTable, ByVal ModuleName As String, ByVal ViewName As String, ByRef Cols As String, ByVal ForUpdate As Boolean, ByRef Alert As String)
        dtCols = QueryTable("SELECT ColName, Caption, UpdateDBType, Editable, KeyCol FROM tblModuleTableCols WHERE ModuleName=@p0 AND ViewName=@p1 ORDER BY DispOrder", ModuleName, ViewName)
        Cols = String.Join(",", dtCols.Rows.Cast(Of DataRow)().Select(Function(R) NZStr(R("ColName"))))
        If dtCols.Rows.Count = 0 Then Alert = "No columns are set up for " & ModuleName & "." & ViewName
    End Sub

    ''' <summary>How a module view's field is quoted when it is updated: string, date, datetime, numeric, function or nvarchar.</summary>
    Public Function GetModuleFieldUpdateDBType(ByVal ModuleName As String, ByVal ViewName As String, ByVal FieldName As String) As String
        Dim Found As DataTable = QueryTable("SELECT UpdateDBType FROM tblModuleTableCols WHERE ModuleName=@p0 AND ViewName=@p1 AND ColName=@p2", ModuleName, ViewName, FieldName)
        Return If(Found.Rows.Count > 0, NZStr(Found.Rows(0)(0)), "")
    End Function

    ''' <summary>
    ''' Fills the spread with Data, headed by the captions of dtCols; DBCols gets the quoted column
    ''' names and DBKeys the key column's values of the rows, for the page's script.
    ''' </summary>
    Public Sub PopulateSpread(ByVal Spread As FarPoint.Web.Spread.FpSpread, ByVal dtCols As DataTable, ByVal Data As DataTable, ByVal ViewName As String, ByRef DBCols As String,
            ByRef DBKeys As String, Optional ByVal Reserved6 As Object = Nothing, Optional ByVal Reserved7 As Object = Nothing, Optional ByVal Reserved8 As Object = Nothing, Optional ByVal InitSpread As Boolean = True)
        Dim Sheet As DataTable = Data.Copy()
        Dim KeyCol As String = ""
        For Each R As DataRow In dtCols.Rows
            If Sheet.Columns.Contains(NZStr(R("ColName"))) Then Sheet.Columns(NZStr(R("ColName"))).Caption = NZStr(R("Caption"), NZStr(R("ColName")))
            If NZBool(R("KeyCol")) Then KeyCol = NZStr(R("ColName"))
        Next
        Spread.ActiveSheetView.DataSource = Sheet
        DBCols = String.Join(",", Sheet.Columns.Cast(Of DataColumn)().Select(Function(C) "'" & HttpUtility.JavaScriptStringEncode(C.ColumnName) & "'"))
        DBKeys = If(KeyCol = "", "", String.Join(",", Sheet.Rows.Cast(Of DataRow)().Select(Function(R) NZInt(R(KeyCol)))))
    End Sub

    ''' <summary>The rows of SQL run with @p0, @p1 ... = Values.</summary>
    Private Function QueryTable(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
        Dim Result As New DataTable
        Using Cnn = OpenConnection(), Cmd As New SqlCommand(SQL, Cnn), Adapter As New SqlDataAdapter(Cmd)
            For i As Integer = 0 To Values.Length - 1
                Cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            Adapter.Fill(Result)
        End Using
        Return Result
    End Function

End Module
