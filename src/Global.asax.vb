Namespace ASP

    ' The application class of the site (Global.asax), which the page's ApplicationInstance names.
    Public Class global_asax
        Inherits HttpApplication
    End Class

End Namespace
