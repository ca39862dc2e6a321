Option Strict Off

' What the form's code calls and no file of the program held: the command-line runs that 002 (PELSANIA) and 003
' (the installer) start, IsClient and UpdateByKumas for Button8's price update, the drive of the DRS folder and,
' where names keep their letter case (Linux), drs\WIN3 and FILE.TBL spelt as on disk.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The command-line runs: the callers start the program in drs\win3 and wait for it to end. /BATCH updates
    ''' every generic-name record without asking (002 after a master sheet, 003 after the master update), /REPAIR
    ''' repairs the changed generic-name records and /REPAIR202304 does the same on the April 2023 master (002
    ''' after applying its sheets). The form closes when the run is over.
    ''' </summary>
    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim args = My.Application.CommandLineArgs
        If args.Count = 0 Then Return
        Select Case args(0).Trim().ToUpperInvariant()
            Case "/BATCH"
                IppanmeiKoushin(False, True)
            Case "/REPAIR"
                RepairGenRec_IppanmeiOnly(False)
            Case "/REPAIR202304"
                RepairGenRec_IppanmeiOnly(True)
            Case Else
                Return
        End Select
        Me.Close()
    End Sub

    ''' <summary>
    ''' A client PC reaches the master tables on the server: FILE.TBL gives them a path with "\\\", the mark by
    ''' which the installer (003) and the schema update (020) tell a client from the server.
    ''' </summary>
    Private Function IsClient() As Boolean
        Return InStr(GetPathFromFileTblA("kusuri", ".dbf"), "\\\") > 0
    End Function

    ''' <summary>
    ''' Takes the drug price of the full master's record (the current record of kumasPool) into the current
    ''' record of kusuriPool, and its name unless the record is a site's renamed copy (updatedSeq: its KU_SEQ of
    ''' 150-255 was looked up as 0). True when the record changed; storing it is left to the caller.
    ''' </summary>
    Private Function UpdateByKumas(ByVal kusuriPool As Object, ByVal kumasPool As Object, ByVal updatedSeq As Boolean) As Boolean
        Dim changed As Boolean = False
        If CovDouble3(kusuriPool.Ten) <> CovDouble3(kumasPool.Ten) Then
            kusuriPool.Ten = kumasPool.Ten
            changed = True
        End If
        If Not updatedSeq AndAlso kusuriPool.Name <> kumasPool.Name Then
            kusuriPool.Name = kumasPool.Name
            changed = True
        End If
        Return changed
    End Function

    ''' <summary>
    ''' The root of the drive a path lies on ("C:\"). Where paths have no drives (Mono on Linux) the folder that
    ''' stands for the drive: the one that holds the drs folder the path lies in.
    ''' </summary>
    Private Shared Function DriveRoot(ByVal path As String) As String
        If IO.Path.VolumeSeparatorChar = ":"c Then Return IO.Path.GetPathRoot(path)
        Dim at As Integer = (path.Replace("\", "/") & "/").ToLowerInvariant().LastIndexOf("/drs/")
        If at < 0 Then Return IO.Path.GetPathRoot(path)
        Return path.Substring(0, at + 1)
    End Function

    ''' <summary>
    ''' A path with each name spelt as on disk where only the letter case differs: Windows ignores the case of
    ''' names, Linux does not.
    ''' </summary>
    Private Shared Function AsOnDisk(ByVal path As String) As String
        If IO.Path.VolumeSeparatorChar = ":"c Then Return path
        Dim found As String = "/"
        For Each part As String In path.Replace("\", "/").Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim name As String = IO.Path.Combine(found, part)
            If Not IO.Directory.Exists(name) AndAlso Not IO.File.Exists(name) AndAlso IO.Directory.Exists(found) Then
                For Each d As String In IO.Directory.GetFileSystemEntries(found)
                    If String.Equals(IO.Path.GetFileName(d), part, StringComparison.OrdinalIgnoreCase) Then name = d
                Next
            End If
            found = name
        Next
        Return found
    End Function
End Class
