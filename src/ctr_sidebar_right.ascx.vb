''' <summary>
''' Right sidebar user control's code-behind, with no members beyond UserControl's.
''' </summary>
Public Class ctr_sidebar_right
    Inherits System.Web.UI.UserControl
End Class
