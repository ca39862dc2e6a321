' Stand-in for Microsoft.VisualBasic's ChDrive, which throws on Mono (no drive letters on Linux:
' there the "drive" PELSANIA works with is a folder, PELSANIAMAIN.CurrentDrive, and the ChDir that
' follows names it whole, so there is no drive to change to). Compiled into 002_PELSANIA, whose
' namespace it joins so that its ChDrive calls bind here; on Windows it hands on to the runtime.
' (stubs/VisualBasic/FileSystem.cs is the same for the C# part 011.)
Module ChDriveStandIn
    Public Sub ChDrive(ByVal Drive As String)
        If System.IO.Path.VolumeSeparatorChar = ":"c Then
            Microsoft.VisualBasic.FileSystem.ChDrive(Drive)
        End If
    End Sub
End Module
