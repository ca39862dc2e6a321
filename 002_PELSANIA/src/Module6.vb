''' <summary>
''' Reports whether a sheet name appears as a whole line of a log file of processed sheets. It
''' returns 1 on the first exact match and 0 otherwise.
''' </summary>
Module Module6

    '--------------------------------------------------------
    ' 処理済みファイルに対象のシートが存在するかどうか確認する
    '　1：存在する
    '　0：存在しない
    '--------------------------------------------------------
    Public Const EXIST_IN_LOG = 1
    Public Const NOT_EXIST_IN_LOG = 0
    Public Function check_in_logfile(ByVal logfile_name As String, ByVal sheet_name As String) As Integer
        Dim fileno As Integer
        Dim st As String
        Dim logfilecheck As Integer = NOT_EXIST_IN_LOG

        fileno = 2

        ' FreeFile replaces the 2 set above. The file is opened for input, so a missing log file
        ' makes FileOpen throw rather than return 0.
        fileno = FreeFile()
        FileOpen(fileno, logfile_name, OpenMode.Input)
        While Not EOF(fileno)
            st = LineInput(fileno)
            If st = sheet_name Then
                logfilecheck = EXIST_IN_LOG
                Exit While
            End If
        End While
        FileClose(fileno)
        If logfilecheck = EXIST_IN_LOG Then
            check_in_logfile = EXIST_IN_LOG
        Else
            check_in_logfile = NOT_EXIST_IN_LOG
        End If


    End Function

End Module
