''' <summary>
''' Sidebar user control's code-behind; all of its behavior comes from UserControl itself.
''' </summary>
Public Class ctr_sidebar
    Inherits System.Web.UI.UserControl
End Class
