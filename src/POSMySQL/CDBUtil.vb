Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Opens the page's MySQL connections and runs its SQL on them.
    ''' </summary>
    Public Class CDBUtil

        ''' <summary>
        ''' Opens the branch's own database, DBServer and DBName of Web.config.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Return EstablishConnection(ConfigurationManager.AppSettings("DBServer"), ConfigurationManager.AppSettings("DBName"))
        End Function

        ''' <summary>
        ''' Opens dbName on server with DBUser and DBPassword of Web.config; throws when it can't.
        ''' </summary>
        Public Function EstablishConnection(ByVal server As String, ByVal dbName As String) As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder
            builder.Server = server
            builder.Database = dbName
            builder.UserID = ConfigurationManager.AppSettings("DBUser")
            builder.Password = ConfigurationManager.AppSettings("DBPassword")
            builder.SslMode = MySqlSslMode.Disabled
            builder.CharacterSet = "utf8mb4"
            Dim cnn As New MySqlConnection(builder.ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(sql, cnn)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Runs the statement string; several statements joined by ";" run in one call.
        ''' </summary>
        Public Sub sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection)
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
