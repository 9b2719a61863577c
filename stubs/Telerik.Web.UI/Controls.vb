' Stand-in for Telerik UI for ASP.NET AJAX, which no registry here serves: only the three controls
' that the login page declares, as plain containers that render what they hold.
Namespace Telerik.Web.UI
    Public Class RadCodeBlock
        Inherits System.Web.UI.Control
    End Class

    Public Class RadScriptManager
        Inherits System.Web.UI.Control
    End Class

    Public Class RadAjaxManager
        Inherits System.Web.UI.Control
    End Class
End Namespace
