' Declares a participant listing page whose only member is a JSON reader.
Imports iControls
Partial Public Class ParticipantListing_WELDETOR
    Inherits System.Web.UI.Page

    Private JR As New JsonFx.Json.JsonReader

End Class
