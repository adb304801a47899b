''' <summary>The application's settings in web.config.</summary>
Public Class ConfigManager

    ' The name of the connectionStrings entry that the pages read their data from.
    Public Shared ReadOnly Property ConnectionStringName() As String
        Get
            Return ConfigurationManager.AppSettings("ConnectionStringName")
        End Get
    End Property

End Class
