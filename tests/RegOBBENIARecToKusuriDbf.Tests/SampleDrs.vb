Imports System.Text.RegularExpressions
Imports PantbLib

' The sample DRS tree of the repository (stubs/drs: the master tables in dbf, win3\file.tbl naming them); each test
' works on a copy of it in a temporary folder.
Public Class SampleDrs
    Private ReadOnly tree As String

    Public Sub New()
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(repo, "stubs", "drs", "dbf", "masters.csx"))
            repo = Path.GetDirectoryName(repo.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        tree = Path.Combine(repo, "stubs", "drs")
    End Sub

    ''' <summary>A fresh copy of the tree; returns its drs/win3 folder, where the program runs.</summary>
    Public Function NewCopy() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "p017-" & Guid.NewGuid().ToString("N"))
        FileIO.FileSystem.CopyDirectory(tree, Path.Combine(root, "drs"))
        Return Path.Combine(root, "drs", "win3")
    End Function

    Public Shared Sub Remove(ByVal win3 As String)
        Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(win3)), True)
    End Sub

    ''' <summary>A master table (or index) of the copy whose win3 folder is given: in its dbf folder.</summary>
    Public Shared Function Master(ByVal win3 As String, ByVal name As String) As String
        Return Path.GetFullPath(Path.Combine(win3, "..", "dbf", name))
    End Function

    ''' <summary>The records of a table in the engine's "NAME T LEN VALUE,..." form ('*' first when deleted).</summary>
    Public Shared Function Records(ByVal table As String) As List(Of String)
        Dim t As DbfTable = DbfTable.Open(table)
        Try
            Return Enumerable.Range(1, t.RecordCount).Select(Function(r) t.FormatRecord(t.Read(r))).ToList()
        Finally
            t.Release()
        End Try
    End Function

    ''' <summary>A field's value in such a record, text without its quotes and blanks.</summary>
    Public Shared Function Field(ByVal record As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(record, "(^|,)\*?" & name & " \w \d+ (""(?<t>[^""]*)""|(?<v>[^,]*))")
        Return If(m.Groups("t").Success, m.Groups("t").Value.Trim(), m.Groups("v").Value.Trim())
    End Function

    ''' <summary>The records of one drug in a master table: KU_NCODE and KU_SEQ ("0x33": its generic-name record).</summary>
    Public Shared Function Drug(ByVal win3 As String, ByVal table As String, ByVal ncode As Integer, ByVal seq As String) As List(Of String)
        Return Records(Master(win3, table)).Where(Function(r) Field(r, "KU_NCODE") = ncode.ToString() AndAlso Field(r, "KU_SEQ") = seq).ToList()
    End Function
End Class
