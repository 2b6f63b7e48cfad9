Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ' Opens a connection to the back office database named by the "POS" connection string in web.config.
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function
    End Class
End Namespace
