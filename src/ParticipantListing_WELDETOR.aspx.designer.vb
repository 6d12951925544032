Option Strict On
Option Explicit On


Partial Public Class ParticipantListing_WELDETOR

End Class
