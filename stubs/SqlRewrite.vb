' Stand-in helper, not the real provider: shared by the SQL Server and Jet stand-ins, which hand
' the program's SQL to SQLite.
Public Module SqlRewrite

    ''' <summary>
    ''' SQLite has no "delete from A from A inner join B on ... where ...": that one form becomes a
    ''' delete of the same rows of A by rowid. Any other statement is returned as it is.
    ''' </summary>
    Public Function RewriteDeleteJoin(ByVal sql As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(sql, "^\s*delete\s+from\s+(\w+)\s+from\s+(.*)$", _
            "delete from $1 where rowid in (select $1.rowid from $2)", _
            System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
    End Function
End Module
