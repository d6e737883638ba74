' Stands in for SQL Server: rewrites the T-SQL that SQLite does not take, and only that.
Imports System.Text.RegularExpressions

Public Module SqlRewriter

    ''' <summary>SELECT TOP n ... becomes ... LIMIT n.</summary>
    Public Function Rewrite(Sql As String) As String
        Dim Top As Match = Regex.Match(Sql, "^\s*select\s+top\s+(\d+)\s+(.*?)\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Top.Success Then Return "select " & Top.Groups(2).Value & " limit " & Top.Groups(1).Value
        Return Sql
    End Function

    ''' <summary>An install script's batches (split at GO lines), with IDENTITY keys and getdate() rewritten.</summary>
    Public Function ScriptBatches(Script As String) As IEnumerable(Of String)
        Script = Regex.Replace(Script, "\bINT\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
        Script = Regex.Replace(Script, "\bgetdate\(\)", "(strftime('%Y-%m-%d %H:%M:%S','now','localtime'))", RegexOptions.IgnoreCase)
        Return Regex.Split(Script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Where(Function(b) b.Trim() <> "")
    End Function

End Module
