' Stand-in for the commercial Telerik.Web.UI library, which no registry here serves: only the two
' controls the playback page declares, each doing what its ASP.NET base class does.
Namespace Telerik.Web.UI
    Public Class RadScriptManager
        Inherits System.Web.UI.ScriptManager
    End Class

    Public Class RadAjaxManager
        Inherits System.Web.UI.WebControls.WebControl
    End Class
End Namespace
