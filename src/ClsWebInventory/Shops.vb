Imports System.Net.NetworkInformation
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory

    ''' <summary>
    ''' Query results come straight from the database. Rows are read in whatever order the server
    ''' returns them, since the SELECT has no ORDER BY.
    ''' </summary>
    Public Class Shops

        ''' <summary>
        ''' Returns the ipconnection rows of the shop; when ipConnection is not "", only the rows with
        ''' that address.
        ''' </summary>
        Public Shared Function GetIPConnection(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByVal ipConnection As String) As List(Of IPConnection_Data)
            Dim result As New List(Of IPConnection_Data)
            ' The (@IPConnection='' OR ...) test lets one statement serve both cases. One
            ' parameter is compared twice, so both filters always use the same value.
            Using cmd As New MySqlCommand("SELECT IPConnection, DatabaseName FROM ipconnection WHERE ShopID=@ShopID AND (@IPConnection='' OR IPConnection=@IPConnection)", objCnn)
                cmd.Parameters.AddWithValue("@ShopID", shopID)
                cmd.Parameters.AddWithValue("@IPConnection", ipConnection)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim row As New IPConnection_Data
                        ' ToString turns a NULL column into "" rather than Nothing, so callers
                        ' always get strings.
                        row.IPConnection = reader("IPConnection").ToString
                        row.DatabaseName = reader("DatabaseName").ToString
                        result.Add(row)
                    End While
                End Using
            End Using
            ' A shop with no matching rows gives an empty list, not Nothing.
            Return result
        End Function

        ''' <summary>
        ''' True when an ICMP ping of the host succeeds.
        ''' </summary>
        Public Shared Function PingHost(ByVal host As String) As Boolean
            Using objPing As New Ping
                ' Send waits for its default timeout. A reply with any status other than Success
                ' gives False. Errors such as an unresolvable host name are thrown as exceptions
                ' instead.
                Return objPing.Send(host).Status = IPStatus.Success
            End Using
        End Function

    End Class

End Namespace
