''' <summary>
''' Footer user control's code-behind; it adds nothing to UserControl's behavior.
''' </summary>
Public Class ctr_footer
    Inherits System.Web.UI.UserControl
End Class
