' Stand-in for Telerik's RadComboBox (Telerik.Web.UI), written from the module's use of it: a list
' kept in ViewState, rendered as a plain <select>, or as a text box with suggestions when custom
' text is allowed.
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Telerik.Web.UI

    Public Class RadComboBoxItem
        Public Property Text As String
        Public Property Value As String

        Public Sub New()
            Me.New("", "")
        End Sub

        Public Sub New(ByVal Text As String)
            Me.New(Text, Text)
        End Sub

        Public Sub New(ByVal Text As String, ByVal Value As String)
            Me.Text = Text
            Me.Value = Value
        End Sub
    End Class

    Public Class RadComboBoxItemCollection
        Inherits List(Of RadComboBoxItem)

        Public Function FindItemIndexByText(ByVal Text As String) As Integer
            Return FindIndex(Function(I) String.Equals(I.Text, Text, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function FindItemIndexByValue(ByVal Value As String) As Integer
            Return FindIndex(Function(I) String.Equals(I.Value, Value, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>
    ''' Carries no data in this stub, while Telerik's arguments for this event give the old and new
    ''' text and value.
    ''' </summary>
    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    <ValidationProperty("Text"), ParseChildren(True, "Items"), PersistChildren(False)>
    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Private ReadOnly _Items As New RadComboBoxItemCollection
        ''' <summary>A SelectedValue set before the items are bound, chosen once they are.</summary>
        Private PendingValue As String

        Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs)

        Public Property DataSource As Object
        Public Property DataTextField As String = ""
        Public Property DataValueField As String = ""
        Public Property AutoPostBack As Boolean
        Public Property AppendDataBoundItems As Boolean
        Public Property AllowCustomText As Boolean
        Public Property EmptyMessage As String = ""

        <PersistenceMode(PersistenceMode.InnerDefaultProperty)>
        Public ReadOnly Property Items As RadComboBoxItemCollection
            Get
                Return _Items
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Dim Index As Integer = CInt(If(ViewState("SelectedIndex"), If(_Items.Count > 0 AndAlso Not AllowCustomText, 0, -1)))
                Return If(Index < _Items.Count, Index, -1)
            End Get
            Set(ByVal value As Integer)
                ViewState("SelectedIndex") = value
                ViewState("Text") = Nothing
                PendingValue = Nothing
            End Set
        End Property

        Public ReadOnly Property SelectedItem As RadComboBoxItem
            Get
                Return If(SelectedIndex >= 0, _Items(SelectedIndex), Nothing)
            End Get
        End Property

        Public Property SelectedValue As String
            Get
                Return If(SelectedItem Is Nothing, "", SelectedItem.Value)
            End Get
            Set(ByVal value As String)
                SelectedIndex = _Items.FindItemIndexByValue(value)
                PendingValue = value
            End Set
        End Property

        ''' <summary>The text shown: typed text when custom text is allowed, else the selected item's text.</summary>
        Public Property Text As String
            Get
                If ViewState("Text") IsNot Nothing Then Return CStr(ViewState("Text"))
                Return If(SelectedItem Is Nothing, "", SelectedItem.Text)
            End Get
            Set(ByVal value As String)
                ViewState("Text") = value
            End Set
        End Property

        Public Function FindItemIndexByText(ByVal Text As String) As Integer
            Return _Items.FindItemIndexByText(Text)
        End Function

        Public Function FindItemIndexByValue(ByVal Value As String) As Integer
            Return _Items.FindItemIndexByValue(Value)
        End Function

        Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
            MyBase.OnDataBinding(e)
            If DataSource Is Nothing Then Return
            If Not AppendDataBoundItems Then _Items.Clear()
            ViewState("SelectedIndex") = Nothing
            ViewState("Text") = Nothing
            Dim Rows As IEnumerable = If(TypeOf DataSource Is DataTable, CType(DataSource, DataTable).DefaultView, CType(DataSource, IEnumerable))
            For Each Row As Object In Rows
                Dim Text As String = If(DataTextField = "", Convert.ToString(Row), Convert.ToString(DataBinder.Eval(Row, DataTextField)))
                Dim Value As String = If(DataValueField = "", Text, Convert.ToString(DataBinder.Eval(Row, DataValueField)))
                _Items.Add(New RadComboBoxItem(Text, Value))
            Next
            If PendingValue IsNot Nothing AndAlso _Items.FindItemIndexByValue(PendingValue) >= 0 Then SelectedValue = PendingValue
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), _Items.Select(Function(I) New String() {I.Text, I.Value}).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim State As Pair = CType(savedState, Pair)
            MyBase.LoadViewState(State.First)
            _Items.Clear()
            For Each I As String() In CType(State.Second, String()())
                _Items.Add(New RadComboBoxItem(I(0), I(1)))
            Next
        End Sub

        ''' <summary>
        ''' A plain select, or with AllowCustomText a span holding an input tied to a datalist of
        ''' the item texts; Telerik's RadComboBox renders its own input and dropdown markup driven
        ''' by client script, so page script or styles written against that markup find nothing
        ''' here.
        ''' </summary>
        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return If(AllowCustomText, HtmlTextWriterTag.Span, HtmlTextWriterTag.Select)
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            If Not AllowCustomText Then
                writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
                If AutoPostBack Then writer.AddAttribute("onchange", Page.ClientScript.GetPostBackEventReference(Me, ""))
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            If AllowCustomText Then
                writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
                writer.AddAttribute(HtmlTextWriterAttribute.Value, Text)
                writer.AddAttribute("list", ClientID & "_list")
                If EmptyMessage <> "" Then writer.AddAttribute("placeholder", EmptyMessage)
                If Not IsEnabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
                If AutoPostBack Then writer.AddAttribute("onchange", Page.ClientScript.GetPostBackEventReference(Me, ""))
                writer.RenderBeginTag(HtmlTextWriterTag.Input)
                writer.RenderEndTag()
                writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID & "_list")
                writer.RenderBeginTag("datalist")
            End If
            For i As Integer = 0 To _Items.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Value, If(AllowCustomText, _Items(i).Text, OptionValue(_Items(i))))
                If i = SelectedIndex AndAlso Not AllowCustomText Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(_Items(i).Text)
                writer.RenderEndTag()
            Next
            If AllowCustomText Then writer.RenderEndTag()
        End Sub

        ''' <summary>What an option posts: the item's Value, or its Text when it has none, as the chosen item is kept whatever its Value.</summary>
        Private Shared Function OptionValue(ByVal Item As RadComboBoxItem) As String
            Return If(Item.Value = "", Item.Text, Item.Value)
        End Function

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim Posted As String = postCollection(postDataKey)
            If Posted Is Nothing Then Return False
            Dim OldText As String = Text
            If AllowCustomText Then
                Dim Index As Integer = _Items.FindItemIndexByText(Posted)
                ViewState("SelectedIndex") = Index
                ViewState("Text") = If(Index >= 0, Nothing, Posted)
            Else
                SelectedIndex = _Items.FindIndex(Function(I) String.Equals(OptionValue(I), Posted, StringComparison.OrdinalIgnoreCase))
            End If
            Return OldText <> Text
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs)
        End Sub

    End Class

End Namespace
