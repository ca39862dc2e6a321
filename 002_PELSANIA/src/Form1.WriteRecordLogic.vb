' Adds or removes logic-master records through a passed-in record object, matching each record on
' its LOGIC tag. Write_Record_Logic sets the key and runs selection 1. Only when selection 1 has
' rows does it also run selection 2, walking each selection with MoveTop, GetFields and MoveNext.
' Mode 1 adds and stores a new record unless a scanned record already holds the same logic value,
' and mode 3 removes every matching record from both selections. Each write or removal is logged
' through MakeDebugFile, and any object call returning -2 ends the function with -5.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Data
Imports System.Runtime.InteropServices
Imports System


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Variable Declare... (Read_MST_TRAN_Record,APP_UPD_TRAN_Record,"

#Region "定数設定... for Logical code master"
#End Region


#End Region

#Region "Write Logic record START... (Public Function Write_Record_Logic & Write_Record & DeleteReocrd...)"
    ''' <summary>
    ''' Returns 1 when the record is written or already present, and -1 when a write status check
    ''' fails. Delete returns 3 or -3. It returns 0 when delete finds no rows in selection 1 or when
    ''' APP_or_UPD is neither 1 nor 3, and -5 when any object call reports -2. Row_num and FieldFlag
    ''' are not read here.
    ''' </summary>
    Private Function Write_Record_Logic(ByVal APP_or_UPD As Integer, ByVal obj As Object, ByVal KeyTabane As String, ByVal LogicInfo As String, _
        ByVal set_str As String, ByVal Row_num As Integer, ByVal FieldFlag() As Boolean)

        Dim select_stat As Integer = 0
        Dim ret_selectnum As Integer
        ' Counts scanned rows, so each loop stops after as many rows as the selection reported.
        Dim sRecNO As Integer
        Dim movetopval As Integer
        Dim sSegCons As String
        ' addval, setfieldsval and savedbval start at 0, so when the write is skipped they still
        ' pass the success check at the end.
        Dim addval As Integer
        Dim setfieldsval As Integer
        Dim savedbval As Integer
        Dim retval As Integer = 0

        Dim IsKEY4 As Integer
        Dim flag As Integer

        ' The key length is 4 when IsLC4(3) is True and 2 otherwise. The call must return 0 for
        ' the final status to count as success.
        If IsLC4(3) = True Then
            IsKEY4 = obj.setkeyvalueandkeylength(KeyTabane, 4)
        Else
            IsKEY4 = obj.setkeyvalueandkeylength(KeyTabane, 2)
        End If
        If IsKEY4 = -2 Then
            GoTo return_retval
        End If
        ' Select returns a row count or -2; for example, 3 means the loop below reads 3 records.
        select_stat = obj.Select(1)
        If select_stat = -2 Then
            GoTo return_retval
        End If

        If APP_or_UPD = 1 Then      'Write SQL statement
            movetopval = 1
            flag = 0
            If select_stat > 0 Then    'データーが存在する...
                ''MoveTopで先頭レコードを参照する
                sRecNO = 0
                movetopval = obj.MoveTop
                If movetopval = -2 Then
                    GoTo return_retval
                End If

                Do While sRecNO < select_stat
                    sSegCons = obj.GetFields
                    ' Compares the trimmed LOGIC tag of the current record with LogicInfo. A match
                    ' means the value already exists, so the add is skipped.
                    If Trim(GetLogicMasterTagData("getstr", sSegCons, "LOGIC", 2)) = LogicInfo Then
                        GoTo skip_write
                    End If
                    sRecNO = sRecNO + 1
                    flag = obj.MoveNext
                    If flag = -2 Then
                        GoTo return_retval
                    End If
                Loop

                ' Selection 2 is searched only when selection 1 had rows and none of them matched.
                ret_selectnum = obj.Select(2)
                If ret_selectnum = -2 Then
                    GoTo return_retval
                End If

                If ret_selectnum > 0 Then    'データーが存在する...
                    ''MoveTopで先頭レコードを参照する
                    sRecNO = 0
                    movetopval = obj.MoveTop
                    If movetopval = -2 Then
                        GoTo return_retval
                    End If

                    Do While sRecNO < ret_selectnum
                        sSegCons = obj.GetFields
                        If Trim(GetLogicMasterTagData("getstr", sSegCons, "LOGIC", 2)) = LogicInfo Then
                            GoTo skip_write
                        End If
                        sRecNO = sRecNO + 1
                        flag = obj.MoveNext
                        If flag = -2 Then
                            GoTo return_retval
                        End If
                    Loop
                End If
            End If

            ' Add, SetFields and StoreToDB run in this order, and each result is kept for the
            ' final success check.
            addval = obj.Add
            If addval = -2 Then
                GoTo return_retval
            End If

            setfieldsval = obj.SetFields(set_str)
            If setfieldsval = -2 Then
                GoTo return_retval
            End If

            ' The log line is tagged PTRAN 0 for a write, giving "[MAST:3][STRAN:1][PTRAN:0]"
            ' followed by the field string.
            Call MakeDebugFile(LOG_FILENAME, "[MAST:" & CStr(3) & "][STRAN:" & CStr(APP_or_UPD) & "][PTRAN:" & "0]" & set_str, 2)
            savedbval = obj.StoreToDB(0)
            If savedbval = -2 Then
                GoTo return_retval
            End If
skip_write:
            ' Reached both after storing and after a match. The cursor goes back to the first row,
            ' and MoveTop must give 1 for success.
            movetopval = obj.MoveTop
            If movetopval = -2 Then
                GoTo return_retval
            End If

            If IsKEY4 = 0 And movetopval = 1 And addval = 0 And setfieldsval = 0 And savedbval = 0 Then
                retval = 1      '1:書き込み成功
            Else
                retval = -1     '-1:書き込み失敗
            End If

        End If

        If APP_or_UPD = 3 Then      'Delete SQL statement
            ' These defaults let the status check pass when nothing matches. flag keeps the last
            ' RemoveFromDB result.
            movetopval = 1
            flag = 0
            addval = 0
            setfieldsval = 0

            If select_stat > 0 Then    'データーが存在する...
                ''MoveTopで先頭レコードを参照する
                sRecNO = 0
                movetopval = obj.MoveTop
                If movetopval = -2 Then
                    GoTo return_retval
                End If

                Do While sRecNO < select_stat
                    sSegCons = obj.GetFields
                    If Trim(GetLogicMasterTagData("getstr", sSegCons, "LOGIC", 2)) = LogicInfo Then
                        flag = obj.RemoveFromDB
                        If flag = -2 Then
                            GoTo return_retval
                        End If
                        Call MakeDebugFile(LOG_FILENAME, "[MAST:" & CStr(3) & "][STRAN:" & CStr(APP_or_UPD) & "][PTRAN:" & "1]" & sSegCons, 2)
                    End If

                    sRecNO = sRecNO + 1
                    ' MoveNext is called only while rows remain, so the cursor never steps past
                    ' the last row. Its result is held in setfieldsval only for the -2 test.
                    If sRecNO < select_stat Then
                        setfieldsval = obj.MoveNext
                    End If
                    If setfieldsval = -2 Then
                        GoTo return_retval
                    End If
                Loop

                ret_selectnum = obj.Select(2)
                If ret_selectnum = -2 Then
                    GoTo return_retval
                End If

                If ret_selectnum > 0 Then    'データーが存在する...
                    ''MoveTopで先頭レコードを参照する
                    sRecNO = 0
                    movetopval = obj.MoveTop
                    If movetopval = -2 Then
                        GoTo return_retval
                    End If

                    Do While sRecNO < ret_selectnum
                        sSegCons = obj.GetFields
                        If Trim(GetLogicMasterTagData("getstr", sSegCons, "LOGIC", 2)) = LogicInfo Then
                            flag = obj.RemoveFromDB
                            If flag = -2 Then
                                GoTo return_retval
                            End If

                            Call MakeDebugFile(LOG_FILENAME, "[MAST:" & CStr(3) & "][STRAN:" & CStr(APP_or_UPD) & "][PTRAN:" & "1]" & sSegCons, 2)
                        End If
                        sRecNO = sRecNO + 1
                        If sRecNO < ret_selectnum Then
                            setfieldsval = obj.MoveNext
                        End If
                        If setfieldsval = -2 Then
                            GoTo return_retval
                        End If
                    Loop
                End If

                ' Success needs the key call to return 0, the last MoveTop to give 1 and the last
                ' removal to give 0. With no match, flag stays 0, so a delete that removes nothing
                ' still returns 3.
                If IsKEY4 = 0 And movetopval = 1 And flag = 0 And addval = 0 Then
                    retval = 3      '3:書き込み成功
                Else
                    retval = -3     '-3:書き込み失敗
                End If
            Else
                ' Selection 2 is not checked when selection 1 returns no rows.
                retval = 0          '0:データーが無い
            End If
        End If

        Write_Record_Logic = retval
        Exit Function

' Shared exit for every -2 status from the record object.
return_retval:
        Write_Record_Logic = -5  'return_retval
    End Function

#End Region

End Class
