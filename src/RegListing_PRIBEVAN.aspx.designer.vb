Option Strict On
Option Explicit On

Partial Public Class RegListing_PRIBEVAN
End Class
