' Stand-in for the commercial control suite's script manager, which NuGet does not serve:
' the page only needs a ScriptManager under this name.
Namespace Telerik.Web.UI
    Public Class RadScriptManager
        Inherits System.Web.UI.ScriptManager
    End Class
End Namespace
