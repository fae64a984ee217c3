'
' The database connection (connection string "Travel" in web.config)
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    Public Class cConnection
        Implements IDisposable
        Public Conn As SqlConnection

        Public Sub New()
            Conn = New SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("Travel").ConnectionString)
            Conn.Open()
        End Sub

        ' Run a query; each @name that the SQL holds is bound from Params, by default the values
        ' that the current table keeps for its filters
        Public Function GetDataReader(ByVal Sql As String, Optional ByVal Params As IDictionary = Nothing) As SqlDataReader
            If Params Is Nothing AndAlso CurrentTable IsNot Nothing Then Params = CurrentTable.Params
            Dim cmd As New SqlCommand(Sql, Conn)
            For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Sql, "@(\w+)")
                Dim name As String = m.Groups(1).Value
                If Params IsNot Nothing AndAlso Params.Contains(name) AndAlso Not cmd.Parameters.Contains("@" & name) Then
                    cmd.Parameters.AddWithValue("@" & name, If(Params(name), DBNull.Value))
                End If
            Next
            Return cmd.ExecuteReader()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Conn IsNot Nothing Then Conn.Dispose()
            Conn = Nothing
        End Sub
    End Class

End Class
