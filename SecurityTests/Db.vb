''' <summary>
''' The SQL Server stand-in that test.sh starts on 127.0.0.1,14330 (login sa, databases Security
''' and Legacy), with the schema of dralaLio/sql/Security.sql loaded once.
''' </summary>
Module Db
    Public Const strServer As String = "127.0.0.1,14330"
    Public Const strConnect As String = "Server=127.0.0.1,14330;Database=Security;User ID=sa;Password=Parola1"
    Private bSchema As Boolean

    Public Sub LoadSchema()
        If bSchema Then Return
        bSchema = True
        Dim strFile As String = IO.Path.Combine(AppContext.BaseDirectory, "../../../../dralaLio/sql/Security.sql")
        For Each strBatch In Text.RegularExpressions.Regex.Split(IO.File.ReadAllText(strFile), "^GO\s*$", Text.RegularExpressions.RegexOptions.Multiline)
            If strBatch.Trim() <> "" Then Exec(strBatch)
        Next
    End Sub

    Public Function Exec(ByVal strSql As String, Optional ByVal strConn As String = strConnect) As Object
        Using cn As New SqlClient.SqlConnection(strConn)
            cn.Open()
            Return New SqlClient.SqlCommand(strSql, cn).ExecuteScalar()
        End Using
    End Function
End Module
