Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsWebInventory

    Public Class Documents

        ''' <summary>
        ''' Returns 1 when documenttype.OnlineMode is 1 for the document type, else 0 (also when the
        ''' type has no row).
        ''' </summary>
        Public Shared Function CheckRequestOnlineMode(ByVal objDB As CDBUtil, ByVal objCnn As MySqlConnection, ByVal documentTypeID As Integer) As Integer
            Using cmd As New MySqlCommand("SELECT OnlineMode FROM documenttype WHERE DocumentTypeID=@DocumentTypeID", objCnn)
                cmd.Parameters.AddWithValue("@DocumentTypeID", documentTypeID)
                Dim value As Object = cmd.ExecuteScalar()
                If Not IsDBNull(value) AndAlso value IsNot Nothing AndAlso CInt(value) = 1 Then
                    Return 1
                End If
            End Using
            Return 0
        End Function

    End Class

End Namespace
