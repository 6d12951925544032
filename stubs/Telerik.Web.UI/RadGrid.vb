' Stand-in for Telerik's RadGrid (Telerik.Web.UI), written from the module's use of it: a table
' of columns declared in markup (bound, template, button and edit columns), built from its
' DataSource on DataBind or Rebind (NeedDataSource) and rebuilt from ViewState on postback, so
' that template controls keep their posted values. Child commands bubble up as ItemCommand and
' Edit/Update/Delete/InitInsert/PerformInsert/Cancel/Page; edit and insert forms come from the
' FormTemplate; paging is applied by the grid itself.
Imports System.ComponentModel

Namespace Telerik.Web.UI

    Public MustInherit Class GridColumn
        Public Property UniqueName As String = ""
        Public Property HeaderText As String = ""
        Public Property Visible As Boolean = True

        ''' <summary>Creates a data item's cell controls; BindCell then fills it from the row when binding.</summary>
        Friend Overridable Sub InitializeCell(ByVal Cell As TableCell, ByVal Item As GridItem)
        End Sub

        Friend Overridable Sub BindCell(ByVal Cell As TableCell, ByVal Row As Object)
        End Sub

        Friend Overridable Sub InitializeHeader(ByVal Cell As TableCell)
            Cell.Text = HeaderText
        End Sub
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn
        Public Property DataField As String = ""
        Public Property DataFormatString As String = ""

        Friend Overrides Sub BindCell(ByVal Cell As TableCell, ByVal Row As Object)
            ' Always HTML-encodes the cell text, while Telerik's GridBoundColumn writes it
            ' unencoded unless its HtmlEncode property is set.
            Cell.Text = HttpUtility.HtmlEncode(If(DataFormatString = "", Convert.ToString(DataBinder.Eval(Row, DataField)), DataBinder.Eval(Row, DataField, DataFormatString)))
        End Sub
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridItem))>
        Public Property ItemTemplate As ITemplate

        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridItem))>
        Public Property HeaderTemplate As ITemplate

        Friend Overrides Sub InitializeCell(ByVal Cell As TableCell, ByVal Item As GridItem)
            If ItemTemplate IsNot Nothing Then ItemTemplate.InstantiateIn(Cell)
        End Sub

        Friend Overrides Sub InitializeHeader(ByVal Cell As TableCell)
            If HeaderTemplate IsNot Nothing Then HeaderTemplate.InstantiateIn(Cell) Else MyBase.InitializeHeader(Cell)
        End Sub
    End Class

    ''' <summary>A link button in each row that raises CommandName (Delete, Update, Select...).</summary>
    Public Class GridButtonColumn
        Inherits GridColumn
        Public Property CommandName As String = ""
        Public Property Text As String = ""
        Public Property ConfirmText As String = ""

        Friend Overrides Sub InitializeCell(ByVal Cell As TableCell, ByVal Item As GridItem)
            Dim Button As New LinkButton With {.ID = "btn" & UniqueName, .CommandName = CommandName, .Text = Text, .CausesValidation = False}
            If ConfirmText <> "" Then Button.OnClientClick = "if (!confirm('" & HttpUtility.JavaScriptStringEncode(ConfirmText) & "')) return false;"
            Cell.Controls.Add(Button)
        End Sub
    End Class

    ''' <summary>A link button in each row that opens the edit form.</summary>
    Public Class GridEditCommandColumn
        Inherits GridButtonColumn
        Public Sub New()
            CommandName = "Edit"
            Text = "Edit"
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits List(Of GridColumn)

        Public Function FindByUniqueName(ByVal UniqueName As String) As GridColumn
            Return Find(Function(C) String.Equals(C.UniqueName, UniqueName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    <Serializable>
    Public Class GridDataKeyArray
        Inherits List(Of Hashtable)
    End Class

    ''' <summary>The grid's table view: its data keys and whether the insert form is open.</summary>
    Public Class GridTableView
        Private ReadOnly Grid As RadGrid

        Friend Sub New(ByVal Grid As RadGrid)
            Me.Grid = Grid
        End Sub

        Public ReadOnly Property DataKeyValues As GridDataKeyArray
            Get
                Return Grid.DataKeys
            End Get
        End Property

        Public ReadOnly Property IsItemInserted As Boolean
            Get
                Return Grid.Inserting
            End Get
        End Property
    End Class

    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer

        Friend Grid As RadGrid
        Public Property DataItem As Object
        Public Property ItemIndex As Integer = -1

        Public ReadOnly Property OwnerTableView As GridTableView
            Get
                Return Grid.MasterTableView
            End Get
        End Property

        ''' <summary>
        ''' False for every data row in this stub, including the row being edited; only the form
        ''' rows added under it return True, whereas Telerik also marks the edited GridDataItem as
        ''' in edit mode.
        ''' </summary>
        Public Overridable ReadOnly Property IsInEditMode As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Public Class GridHeaderItem
        Inherits GridItem
    End Class

    Public Class GridDataItem
        Inherits GridItem

        ''' <summary>The cell of the column UniqueName.</summary>
        Default Public ReadOnly Property Item(ByVal UniqueName As String) As TableCell
            Get
                Return Cells(Grid.Columns.IndexOf(Grid.Columns.FindByUniqueName(UniqueName)))
            End Get
        End Property
    End Class

    Public Class GridEditFormItem
        Inherits GridDataItem

        Public Overrides ReadOnly Property IsInEditMode As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class GridEditFormInsertItem
        Inherits GridEditFormItem
    End Class

    Public Class GridDataItemCollection
        Inherits List(Of GridDataItem)
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As GridItem

        Public Sub New(ByVal Item As GridItem)
            Me.Item = Item
        End Sub
    End Class

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs
        Public ReadOnly Property Item As GridItem
        Public ReadOnly Property CommandSource As Object

        Public Sub New(ByVal Item As GridItem, ByVal CommandSource As Object, ByVal Args As CommandEventArgs)
            MyBase.New(Args)
            Me.Item = Item
            Me.CommandSource = CommandSource
        End Sub
    End Class

    Public Class GridPageChangedEventArgs
        Inherits GridCommandEventArgs
        Public ReadOnly Property NewPageIndex As Integer

        Public Sub New(ByVal Item As GridItem, ByVal CommandSource As Object, ByVal Args As CommandEventArgs, ByVal NewPageIndex As Integer)
            MyBase.New(Item, CommandSource, Args)
            Me.NewPageIndex = NewPageIndex
        End Sub
    End Class

    Public Class GridPageSizeChangedEventArgs
        Inherits GridCommandEventArgs
        Public ReadOnly Property NewPageSize As Integer

        Public Sub New(ByVal Item As GridItem, ByVal CommandSource As Object, ByVal Args As CommandEventArgs, ByVal NewPageSize As Integer)
            MyBase.New(Item, CommandSource, Args)
            Me.NewPageSize = NewPageSize
        End Sub
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    <ParseChildren(True), PersistChildren(False)>
    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer

        Private ReadOnly _Columns As New GridColumnCollection
        Private ReadOnly _Items As New GridDataItemCollection
        Private _MasterTableView As GridTableView
        Private Table As Table

        Public Event ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs)
        Public Event ItemCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs)
        Public Event UpdateCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs)
        Public Event DeleteCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs)
        Public Event InsertCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs)
        Public Event PageIndexChanged(ByVal sender As Object, ByVal e As GridPageChangedEventArgs)
        ''' <summary>
        ''' Declared but never raised in this stub, which has no page-size selector; Telerik's pager
        ''' raises it when the user picks another page size.
        ''' </summary>
        Public Event PageSizeChanged(ByVal sender As Object, ByVal e As GridPageSizeChangedEventArgs)
        Public Event NeedDataSource(ByVal sender As Object, ByVal e As GridNeedDataSourceEventArgs)

        Public Property DataSource As Object
        ''' <summary>
        ''' Comma-separated names set on the grid itself here; Telerik sets DataKeyNames on
        ''' MasterTableView.
        ''' </summary>
        Public Property DataKeyNames As String = ""
        Public Property AllowPaging As Boolean
        Public Property PageSize As Integer = 10
        Public Property ShowHeader As Boolean = True

        ''' <summary>
        ''' Declared directly on the grid in this stub; in Telerik the form template sits under
        ''' MasterTableView's EditFormSettings, with EditFormType set to Template.
        ''' </summary>
        <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridEditFormItem))>
        Public Property FormTemplate As ITemplate

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return _Columns
            End Get
        End Property

        Public ReadOnly Property Items As GridDataItemCollection
            Get
                EnsureChildControls()
                Return _Items
            End Get
        End Property

        Public ReadOnly Property MasterTableView As GridTableView
            Get
                If _MasterTableView Is Nothing Then _MasterTableView = New GridTableView(Me)
                Return _MasterTableView
            End Get
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return CInt(If(ViewState("PageIndex"), 0))
            End Get
            Set(ByVal value As Integer)
                ViewState("PageIndex") = value
            End Set
        End Property

        Friend Property EditIndex As Integer
            Get
                Return CInt(If(ViewState("EditIndex"), -1))
            End Get
            Set(ByVal value As Integer)
                ViewState("EditIndex") = value
            End Set
        End Property

        Friend Property Inserting As Boolean
            Get
                Return CBool(If(ViewState("Inserting"), False))
            End Get
            Set(ByVal value As Boolean)
                ViewState("Inserting") = value
            End Set
        End Property

        Friend Property DataKeys As GridDataKeyArray
            Get
                If ViewState("DataKeys") Is Nothing Then ViewState("DataKeys") = New GridDataKeyArray
                Return CType(ViewState("DataKeys"), GridDataKeyArray)
            End Get
            Set(ByVal value As GridDataKeyArray)
                ViewState("DataKeys") = value
            End Set
        End Property

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), _Columns.Select(Function(C) C.Visible).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim State As Pair = CType(savedState, Pair)
            MyBase.LoadViewState(State.First)
            Dim Visible As Boolean() = CType(State.Second, Boolean())
            For i As Integer = 0 To Math.Min(Visible.Length, _Columns.Count) - 1
                _Columns(i).Visible = Visible(i)
            Next
        End Sub

        ''' <summary>Raises NeedDataSource, binds, and leaves the edit and insert forms.</summary>
        Public Sub Rebind()
            EditIndex = -1
            Inserting = False
            BindFromSource()
        End Sub

        ''' <summary>Binds the items from DataSource once; ItemDataBound's changes are not bound over again.</summary>
        Public Overrides Sub DataBind()
            OnDataBinding(EventArgs.Empty)
        End Sub

        Private Sub BindFromSource()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
            DataBind()
        End Sub

        Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
            MyBase.OnDataBinding(e)
            If DataSource Is Nothing Then Return
            Dim Rows As List(Of Object)
            If TypeOf DataSource Is DataTable Then
                Rows = CType(DataSource, DataTable).DefaultView.Cast(Of Object)().ToList()
            Else
                Rows = CType(DataSource, IEnumerable).Cast(Of Object)().ToList()
            End If
            If AllowPaging Then
                Dim Pages As Integer = Math.Max(1, CInt(Math.Ceiling(Rows.Count / Math.Max(PageSize, 1))))
                If CurrentPageIndex >= Pages Then CurrentPageIndex = Pages - 1
                ViewState("PageCount") = Pages
                Rows = Rows.Skip(CurrentPageIndex * PageSize).Take(PageSize).ToList()
            End If
            Dim Keys As New GridDataKeyArray
            Dim KeyNames = DataKeyNames.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            For Each Row In Rows
                Dim Key As New Hashtable
                For Each Name In KeyNames
                    Key(Name.Trim()) = DataBinder.Eval(Row, Name.Trim())
                Next
                Keys.Add(Key)
            Next
            DataKeys = Keys
            ViewState("ItemCount") = Rows.Count
            Controls.Clear()
            ClearChildViewState()
            Build(Rows, True)
            ChildControlsCreated = True
        End Sub

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            If ViewState("ItemCount") IsNot Nothing Then Build(Enumerable.Repeat(Of Object)(Nothing, CInt(ViewState("ItemCount"))).ToList(), False)
        End Sub

        ''' <summary>Builds the items: from the data when Binding, else again from ViewState on postback.</summary>
        Private Sub Build(ByVal Rows As List(Of Object), ByVal Binding As Boolean)
            _Items.Clear()
            Table = New Table With {.ID = "t", .CssClass = CssClass}
            Controls.Add(Table)
            If ShowHeader Then
                Dim Header As New GridHeaderItem With {.Grid = Me, .ID = "h"}
                Table.Rows.Add(Header)
                For Each C In _Columns
                    Dim Cell As New TableHeaderCell
                    Header.Cells.Add(Cell)
                    C.InitializeHeader(Cell)
                Next
                If Binding Then Header.DataBind() : RaiseEvent ItemDataBound(Me, New GridItemEventArgs(Header))
            End If
            If Inserting Then AddForm(New GridEditFormInsertItem With {.ID = "n"}, Nothing, -1, Binding)
            For i As Integer = 0 To Rows.Count - 1
                Dim Item As New GridDataItem With {.Grid = Me, .ID = "i" & i, .ItemIndex = i, .DataItem = Rows(i)}
                Table.Rows.Add(Item)
                _Items.Add(Item)
                For Each C In _Columns
                    Dim Cell As New TableCell
                    Item.Cells.Add(Cell)
                    C.InitializeCell(Cell, Item)
                    If Binding Then C.BindCell(Cell, Rows(i))
                Next
                If Binding Then Item.DataBind() : RaiseEvent ItemDataBound(Me, New GridItemEventArgs(Item))
                If i = EditIndex Then AddForm(New GridEditFormItem With {.ID = "e"}, Rows(i), i, Binding)
            Next
            If AllowPaging AndAlso CInt(If(ViewState("PageCount"), 1)) > 1 Then
                Dim Pager As New TableRow With {.ID = "p"}
                Dim Cell As New TableCell With {.ColumnSpan = Math.Max(_Columns.Count, 1)}
                Pager.Cells.Add(Cell)
                Table.Rows.Add(Pager)
                Cell.Controls.Add(New LinkButton With {.ID = "prev", .Text = "&lt;", .CommandName = "Page", .CommandArgument = "Prev", .CausesValidation = False})
                Cell.Controls.Add(New LiteralControl(" Page " & (CurrentPageIndex + 1) & " of " & CInt(ViewState("PageCount")) & " "))
                Cell.Controls.Add(New LinkButton With {.ID = "next", .Text = "&gt;", .CommandName = "Page", .CommandArgument = "Next", .CausesValidation = False})
            End If
        End Sub

        Private Sub AddForm(ByVal Form As GridEditFormItem, ByVal Row As Object, ByVal Index As Integer, ByVal Binding As Boolean)
            Form.Grid = Me
            Form.ItemIndex = Index
            Form.DataItem = Row
            Dim Cell As New TableCell With {.ColumnSpan = Math.Max(_Columns.Count, 1)}
            Form.Cells.Add(Cell)
            Table.Rows.Add(Form)
            If FormTemplate IsNot Nothing Then FormTemplate.InstantiateIn(Cell)
            If Binding Then Form.DataBind() : RaiseEvent ItemDataBound(Me, New GridItemEventArgs(Form))
        End Sub

        Protected Overrides Function OnBubbleEvent(ByVal source As Object, ByVal args As EventArgs) As Boolean
            Dim Command = TryCast(args, CommandEventArgs)
            If Command Is Nothing Then Return False
            Dim Item As GridItem = Nothing
            Dim C As Control = TryCast(source, Control)
            While C IsNot Nothing AndAlso C IsNot Me AndAlso Item Is Nothing
                Item = TryCast(C, GridItem)
                C = C.Parent
            End While
            Dim E As New GridCommandEventArgs(Item, source, Command)
            RaiseEvent ItemCommand(Me, E)
            Select Case Command.CommandName.ToLowerInvariant()
                Case "edit"
                    Inserting = False
                    EditIndex = Item.ItemIndex
                    BindFromSource()
                Case "initinsert"
                    EditIndex = -1
                    Inserting = True
                    BindFromSource()
                Case "cancel" : Rebind()
                ' These three only raise their event, so the edit or insert form stays open and
                ' nothing is rebound unless the handler calls Rebind. Telerik's grid instead
                ' leaves edit or insert mode and rebinds through NeedDataSource after the event,
                ' unless the handler cancels it.
                Case "update" : RaiseEvent UpdateCommand(Me, E)
                Case "delete" : RaiseEvent DeleteCommand(Me, E)
                Case "performinsert" : RaiseEvent InsertCommand(Me, E)
                Case "page"
                    Dim Pages As Integer = CInt(If(ViewState("PageCount"), 1))
                    Dim NewIndex As Integer = CurrentPageIndex + If(CStr(Command.CommandArgument) = "Next", 1, -1)
                    CurrentPageIndex = Math.Max(0, Math.Min(Pages - 1, NewIndex))
                    RaiseEvent PageIndexChanged(Me, New GridPageChangedEventArgs(Item, source, Command, CurrentPageIndex))
                    If NeedDataSourceEvent IsNot Nothing Then BindFromSource()
            End Select
            Return True
        End Function

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Not Page.IsPostBack AndAlso NeedDataSourceEvent IsNot Nothing AndAlso ViewState("ItemCount") Is Nothing Then BindFromSource()
        End Sub

        ''' <summary>
        ''' Writes a plain div around a table, while Telerik's RadGrid emits its own skinned markup
        ''' and client script.
        ''' </summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            If Table Is Nothing Then Return
            For Each Row As TableRow In Table.Rows
                If TypeOf Row Is GridEditFormItem OrElse Row.ID = "p" Then Continue For
                For i As Integer = 0 To Math.Min(Row.Cells.Count, _Columns.Count) - 1
                    Row.Cells(i).Visible = _Columns(i).Visible
                Next
            Next
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
            writer.RenderBeginTag(HtmlTextWriterTag.Div)
            ' Without indenting, as a text area's content would start with the indent's tabs.
            Table.RenderControl(New HtmlTextWriter(writer.InnerWriter, ""))
            writer.RenderEndTag()
        End Sub

    End Class

End Namespace
