' Stand-in for Telerik's RadDatePicker and RadDateTimePicker (Telerik.Web.UI), written from the
' module's use of them: the browser's own date and date-time inputs.
Imports System.Collections.Specialized
Imports System.Globalization

Namespace Telerik.Web.UI.Calendar

    ''' <summary>
    ''' Empty in this stub, while Telerik's arguments for this event carry the old and new dates.
    ''' </summary>
    Public Class SelectedDateChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace Telerik.Web.UI

    ''' <summary>
    ''' Only holds FirstDayOfWeek, which nothing here reads, so setting it has no effect: the
    ''' browser's own picker decides the first day of the week, unlike Telerik's calendar popup.
    ''' </summary>
    Public Class RadCalendar
        Public Property FirstDayOfWeek As WebControls.FirstDayOfWeek = WebControls.FirstDayOfWeek.Default
    End Class

    <ValidationProperty("ValidationDate")>
    Public Class RadDatePicker
        Inherits WebControl
        Implements IPostBackDataHandler

        Private ReadOnly _Calendar As New RadCalendar

        Public Event SelectedDateChanged(ByVal sender As Object, ByVal e As Global.Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs)

        Public Property AutoPostBack As Boolean

        Public Property SelectedDate As Date?
            Get
                Return CType(ViewState("SelectedDate"), Date?)
            End Get
            Set(ByVal value As Date?)
                ViewState("SelectedDate") = value
            End Set
        End Property

        ''' <summary>SelectedDate as an Object: DBNull or Nothing clears it.</summary>
        Public Property DbSelectedDate As Object
            Get
                Return If(SelectedDate.HasValue, CObj(SelectedDate.Value), Nothing)
            End Get
            Set(ByVal value As Object)
                SelectedDate = If(value Is Nothing OrElse IsDBNull(value), CType(Nothing, Date?), CDate(value))
            End Set
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Not SelectedDate.HasValue
            End Get
        End Property

        ''' <summary>What a validator checks: "" when no date is set.</summary>
        Public ReadOnly Property ValidationDate As String
            Get
                Return If(SelectedDate.HasValue, SelectedDate.Value.ToString(InputFormat, CultureInfo.InvariantCulture), "")
            End Get
        End Property

        Public ReadOnly Property Calendar As RadCalendar
            Get
                Return _Calendar
            End Get
        End Property

        Protected Overridable ReadOnly Property InputType As String
            Get
                Return "date"
            End Get
        End Property

        Protected Overridable ReadOnly Property InputFormat As String
            Get
                Return "yyyy-MM-dd"
            End Get
        End Property

        ''' <summary>
        ''' A single native input that the browser renders in its own locale format, instead of
        ''' Telerik's text box with a calendar popup button.
        ''' </summary>
        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Input
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, InputType)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, ValidationDate)
            If AutoPostBack Then writer.AddAttribute("onchange", Page.ClientScript.GetPostBackEventReference(Me, ""))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim Posted As String = postCollection(postDataKey)
            If Posted Is Nothing Then Return False
            Dim Old As Date? = SelectedDate
            Dim Value As Date
            If Posted.Trim() = "" Then
                SelectedDate = Nothing
            ElseIf Date.TryParseExact(Posted, {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm", "yyyy-MM-ddTHH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, Value) OrElse
                    Date.TryParse(Posted, CultureInfo.InvariantCulture, DateTimeStyles.None, Value) Then
                SelectedDate = Value
            End If
            Return Not Nullable.Equals(Old, SelectedDate)
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedDateChanged(Me, New Global.Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs)
        End Sub

    End Class

    Public Class RadDateTimePicker
        Inherits RadDatePicker

        Protected Overrides ReadOnly Property InputType As String
            Get
                Return "datetime-local"
            End Get
        End Property

        Protected Overrides ReadOnly Property InputFormat As String
            Get
                Return "yyyy-MM-ddTHH:mm"
            End Get
        End Property

    End Class

End Namespace
