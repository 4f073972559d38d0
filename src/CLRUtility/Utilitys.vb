Imports System.Globalization

Namespace CLRUtility

    Public Class Utilitys

        ''' <summary>
        ''' Returns the value as a quoted SQL literal 'yyyy-MM-dd HH:mm:ss', Gregorian whatever the
        ''' server's culture.
        ''' </summary>
        Public Shared Function FormatDateTime(ByVal value As DateTime) As String
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

    End Class

End Namespace
