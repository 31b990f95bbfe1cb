' Stand-in for Telerik.Web.UI, a commercial control suite that no registry here serves:
' only the three controls that the page declares, with no members of their own.
Namespace Telerik.Web.UI

    ' A plain container for the markup it holds.
    Public Class RadCodeBlock
        Inherits Control
    End Class

    ' The page's ScriptManager, which Timer1 and ScriptManager.RegisterStartupScript need.
    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ' A plain control that renders nothing.
    Public Class RadAjaxManager
        Inherits Control

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

End Namespace
