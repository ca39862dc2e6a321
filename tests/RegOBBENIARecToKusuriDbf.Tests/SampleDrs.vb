Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports PantbLib

' The sample DRS tree of the repository (stubs/drs) with its master tables made by stubs/drs/dbf/masters.csx in
' win3, once per test class; each test works on a copy of it in a temporary folder.
Public Class SampleDrs
    Implements IDisposable

    Private ReadOnly template As String = Path.Combine(Path.GetTempPath(), "p017-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(repo, "stubs", "drs", "dbf", "masters.csx"))
            repo = Path.GetDirectoryName(repo.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        FileIO.FileSystem.CopyDirectory(Path.Combine(repo, "stubs", "drs"), Path.Combine(template, "drs"))
        Dim engine As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Interop.PantbLib.dll")
        Dim psi As New ProcessStartInfo("csharp", "-r:""" & engine & """ ../dbf/masters.csx") With {
            .WorkingDirectory = Path.Combine(template, "drs", "win3"), .UseShellExecute = False}
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>A fresh copy of the tree; returns its drs/win3 folder, where the program runs.</summary>
    Public Function NewCopy() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "p017-" & Guid.NewGuid().ToString("N"))
        FileIO.FileSystem.CopyDirectory(template, root)
        Return Path.Combine(root, "drs", "win3")
    End Function

    Public Shared Sub Remove(ByVal win3 As String)
        Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(win3)), True)
    End Sub

    ''' <summary>The records of a table in the engine's "NAME T LEN VALUE,..." form ('*' first when deleted).</summary>
    Public Shared Function Records(ByVal win3 As String, ByVal table As String) As List(Of String)
        Dim t As DbfTable = DbfTable.Open(Path.Combine(win3, table))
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

    ''' <summary>The records of one drug: KU_NCODE and KU_SEQ ("0x33": its generic-name record).</summary>
    Public Shared Function Drug(ByVal win3 As String, ByVal table As String, ByVal ncode As Integer, ByVal seq As String) As List(Of String)
        Return Records(win3, table).Where(Function(r) Field(r, "KU_NCODE") = ncode.ToString() AndAlso Field(r, "KU_SEQ") = seq).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(template, True)
    End Sub
End Class
