Namespace MinoLix.Web.UI
    ' The pages' base class.
    Public Class BasePage
        Inherits Page
    End Class
End Namespace
