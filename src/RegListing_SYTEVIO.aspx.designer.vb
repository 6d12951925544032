Option Strict On
Option Explicit On

Partial Public Class RegListing_SYTEVIO
End Class
