Namespace ASP
    ''' <summary>
    ''' The application class of the site; the host creates it from the precompiled global.asax entry.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
