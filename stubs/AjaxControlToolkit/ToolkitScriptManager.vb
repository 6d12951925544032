' Stand-in for the AjaxControlToolkit's script manager: the framework's own ScriptManager.
Namespace AjaxControlToolkit
    Public Class ToolkitScriptManager
        Inherits ScriptManager
    End Class
End Namespace
