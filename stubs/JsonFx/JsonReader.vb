' Stand-in for JsonFx's JsonReader: parses JSON into the late-bound graph the module walks and
' extends: objects as ExpandoObject, arrays as Object(), strings and numbers as .NET values.
' The parsing itself is the framework's JavaScriptSerializer.
Imports System.Dynamic
Imports System.Web.Script.Serialization

Namespace JsonFx.Json

    Public Class JsonReader

        Public Function Read(ByVal input As String) As Object
            If String.IsNullOrWhiteSpace(input) Then Return Nothing
            Return Convert(New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}.DeserializeObject(input))
        End Function

        Private Shared Function Convert(ByVal Value As Object) As Object
            If TypeOf Value Is IDictionary(Of String, Object) Then
                Dim Result As IDictionary(Of String, Object) = New ExpandoObject()
                For Each Pair In CType(Value, IDictionary(Of String, Object))
                    Result(Pair.Key) = Convert(Pair.Value)
                Next
                Return Result
            End If
            If TypeOf Value Is Object() Then Return CType(Value, Object()).Select(Function(V) Convert(V)).ToArray()
            Return Value
        End Function

    End Class

End Namespace

Namespace JsonFx.Serialization
    ''' <summary>Only imported by the module's files.</summary>
    Public Module Serialization
    End Module
End Namespace

Namespace JsonFx.Model
    ''' <summary>Only imported by the module's files.</summary>
    Public Module Model
    End Module
End Namespace
