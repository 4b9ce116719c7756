' Stand-in for Microsoft SQL Server (see README.md): the least translation of T-SQL text that
' lets PostgreSQL run the statements the program and SqlClient send as text.

Friend Module SqlText

    Private ReadOnly s_write As New Regex("\bSET\s+(\[?\w+\]?)\s*\.WRITE\s*\(\s*(@\w+)\s*,\s*(@\w+)\s*,\s*(@\w+)\s*\)", RegexOptions.IgnoreCase)
    Private ReadOnly s_bracket As New Regex("\[((?:[^\]]|\]\])+)\]")
    Private ReadOnly s_nstring As New Regex("(?<![\w'])N'", RegexOptions.IgnoreCase)
    Private ReadOnly s_dbo As New Regex("(?<![\w.])dbo\.", RegexOptions.IgnoreCase)
    Private ReadOnly s_plainIdent As New Regex("^[A-Za-z_][A-Za-z0-9_]*$")

    ''' <summary>An identifier as PostgreSQL should see it: plain names unquoted (PostgreSQL folds
    ''' them to lower case, as the schema's own unquoted names are), others quoted in lower case.</summary>
    Public Function PgIdent(name As String) As String
        Dim n As String = name.Trim()
        If n.StartsWith("[") AndAlso n.EndsWith("]") Then n = n.Substring(1, n.Length - 2).Replace("]]", "]")
        If n.StartsWith("""") AndAlso n.EndsWith("""") AndAlso n.Length > 1 Then n = n.Substring(1, n.Length - 2)
        If s_plainIdent.IsMatch(n) Then Return n
        Return """" & n.ToLowerInvariant().Replace("""", """""") & """"
    End Function

    ''' <summary>Last part of a multi-part name ([db].[dbo].[Table] -> Table), as a PostgreSQL identifier.</summary>
    Public Function PgObjectName(name As String) As String
        Dim parts As New List(Of String)
        For Each m As Match In Regex.Matches(name.Trim(), "\[(?:[^\]]|\]\])*\]|""[^""]*""|[^.\s]+")
            parts.Add(m.Value)
        Next
        If parts.Count = 0 Then Return PgIdent(name)
        Return PgIdent(parts(parts.Count - 1))
    End Function

    Public Function Translate(sql As String) As String
        Dim s As String = sql
        ' column .WRITE(@Bytes, @Offset, @Length): replace @Length bytes at @Offset (append when
        ' @Offset is NULL; to the end when @Length is NULL) - overlay() on bytea.
        s = s_write.Replace(s, Function(m As Match)
                                   Dim c As String = PgIdent(m.Groups(1).Value)
                                   Dim b As String = "(" & m.Groups(2).Value & ")::bytea"
                                   Dim o As String = "(" & m.Groups(3).Value & ")::bigint"
                                   Dim l As String = "(" & m.Groups(4).Value & ")::bigint"
                                   Dim cur As String = "coalesce(" & c & ", ''::bytea)"
                                   Return "SET " & c & " = CASE WHEN " & o & " IS NULL THEN " & cur & " || " & b &
                                          " ELSE overlay(" & cur & " placing " & b & " from (" & o & " + 1)::int for coalesce(" & l & ", length(" & cur & "))::int) END"
                               End Function)
        s = s_bracket.Replace(s, Function(m As Match) PgIdent(m.Value))
        s = s_nstring.Replace(s, "'")
        s = s_dbo.Replace(s, "")
        Return s
    End Function

End Module
