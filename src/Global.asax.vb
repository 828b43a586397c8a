Namespace Global

    ''' <summary>The application class; DateFormat is the date format every page and service stamps with.</summary>
    Public Class Global_asax
        Inherits System.Web.HttpApplication

        Public Shared DateFormat As String = "dd-MMM-yyyy"
    End Class

End Namespace
