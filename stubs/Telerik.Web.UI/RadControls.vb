' Stand-in for the commercial Telerik.Web.UI control suite, which no package registry here serves.
' It holds only the two controls the blocked-IP-address page creates; the real work is done by
' ASP.NET's own ScriptManager and Control.

Namespace Telerik.Web.UI

    ''' <summary>The page's script manager: ASP.NET's ScriptManager, which renders the AJAX scripts.</summary>
    Public Class RadScriptManager
        Inherits System.Web.UI.ScriptManager
    End Class

    ''' <summary>A plain container whose children the page renders through its render delegate.</summary>
    Public Class RadCodeBlock
        Inherits System.Web.UI.Control
    End Class

End Namespace
