Namespace ClsWebInventory

    ''' <summary>
    ''' One ipconnection row: the address of a shop's server and its database's name.
    ''' </summary>
    Public Class IPConnection_Data
        Public Property IPConnection As String
        Public Property DatabaseName As String
    End Class

End Namespace
