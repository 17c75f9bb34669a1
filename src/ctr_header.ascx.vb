''' <summary>
''' Header user control's code-behind, declaring no members beyond UserControl's own.
''' </summary>
Public Class ctr_header
    Inherits System.Web.UI.UserControl
End Class
