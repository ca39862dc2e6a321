''' <summary>
''' Reports whether a given line appears in a text log file, returning `EXIST_IN_LOG` or
''' `NOT_EXIST_IN_LOG`.
''' </summary>
Module BModule6
    Public Const EXIST_IN_LOG As Integer = 1
    Public Const NOT_EXIST_IN_LOG As Integer = 0

    Function Bcheck_in_logfile(ByVal logfile_name As String, ByVal sheet_name As String) As Integer
        Dim freenum As Integer = 2
        Dim LogRecord1 As String
        Dim exist As Integer = NOT_EXIST_IN_LOG

        freenum = FreeFile()
        FileOpen(freenum, logfile_name, OpenMode.Input)
        Do While Not EOF(freenum)
            LogRecord1 = LineInput(freenum)
            ' Each whole line is compared with `sheet_name` as read, without trimming, and the
            ' scan stops at the first match.
            If LogRecord1 = sheet_name Then
                exist = EXIST_IN_LOG
                Exit Do
            End If
        Loop
        FileClose(freenum)

        If exist = EXIST_IN_LOG Then
            Bcheck_in_logfile = EXIST_IN_LOG
        Else
            Bcheck_in_logfile = NOT_EXIST_IN_LOG
        End If
    End Function
End Module
