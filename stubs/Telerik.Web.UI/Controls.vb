' Stand-in for Telerik's simpler controls (Telerik.Web.UI): a text box, the script manager, and the
' decorator, AJAX and code-block controls, which here render their children or nothing.
Namespace Telerik.Web.UI

    <ValidationProperty("Text")>
    Public Class RadTextBox
        Inherits TextBox
    End Class

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    Public Class RadFormDecorator
        Inherits Control
        Public Property DecoratedControls As String = ""
        Public Property Skin As String = ""
    End Class

    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadAjaxManager
        Inherits Control
    End Class

    Public Class RadAjaxLoadingPanel
        Inherits Panel
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

End Namespace

Namespace Telerik.Web.UI.Widgets
    ''' <summary>Only imported by the module's files.</summary>
    Public Module Widgets
    End Module
End Namespace
