' Stand-in for Microsoft.VisualBasic's ChDrive where paths carry no drive letters (Mono on Linux,
' where the original throws). There the "drive" is the folder that stands for it
' (PELSANIAMAIN.CurrentDrive), and it becomes the current directory. On Windows the call is
' handed on unchanged.
Module ChDriveStandIn
    Public Sub ChDrive(ByVal Drive As String)
        If System.IO.Path.VolumeSeparatorChar = ":"c Then
            Microsoft.VisualBasic.FileSystem.ChDrive(Drive)
        Else
            System.IO.Directory.SetCurrentDirectory(Drive)
        End If
    End Sub
End Module
