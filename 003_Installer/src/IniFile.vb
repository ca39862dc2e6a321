' Reads and edits INI files during installation. Numbered INI_* and ONLINESK_INI_* entries read
' through InstallerXml each give a file under gstrDrsDir, an action code, a section, a key and a
' value, and the two Exec subs apply these entries in order. Key-level actions go through ReadIni
' and WriteIni, which wrap the ANSI kernel32 profile functions. Block deletion, file insertion and
' comment-out actions instead read the whole file as text, edit it and rewrite it as Shift-JIS.
' ExecIniFile also rewrites win3\drs.ini and can raise [MasVer] MAX_VER_NUM, while
' ExecOnlineSKIniFile wraps each action in a UTF-8 to Shift-JIS round trip.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices

''' <summary>
''' All members are Shared or Declare statements, so the class holds no state; the INI files on disk
''' are the only shared data between calls.
''' </summary>
Public Class IniFile

    ''' <summary>
    ''' The "A" export is declared, so the strings are marshalled as ANSI; lpReturnedString must
    ''' have room for nSize characters, and longer values come back cut to fit the buffer.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" (
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String,
        ByVal lpReturnedString As StringBuilder,
        ByVal nSize As Integer,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String
    ) As Integer
    ''' <summary>
    ''' Calls the same ANSI export, but the result lands in a caller-supplied byte array, so the
    ''' returned bytes are not decoded into a String.
    ''' </summary>
    Public Declare Function GetPrivateProfileStringByByteArray Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" (
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String,
        ByVal lpReturnedString As Byte(),
        ByVal nSize As Integer,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String
    ) As Integer

    ''' <summary>
    ''' GetPrivateProfileIntA returns nDefault when the key is missing or its value does not start
    ''' with a number.
    ''' </summary>
    Public Declare Function GetPrivateProfileInt Lib "KERNEL32.DLL" Alias "GetPrivateProfileIntA" (
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String,
        ByVal nDefault As Integer,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String
    ) As Integer


    ''' <summary>
    ''' A Nothing lpKeyName removes the whole section and a Nothing lpString removes the key; the
    ''' return value is nonzero on success.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileStringA" (
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpAppName As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String,
        <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String
    ) As Integer

    ''' <summary>
    ''' Returns "" both when the key or file is missing and when the key exists with an empty value,
    ''' so callers cannot tell these apart; the actions in the Exec subs rely on "" meaning
    ''' "absent".
    ''' </summary>
    Public Shared Function ReadIni(ByVal strAppName As String, ByVal strKeyName As String, ByVal strFileName As String) As String
        Dim strRet As String = ""
        Try
            ' Capacity 1024 is passed as nSize, so a value longer than the buffer comes back
            ' truncated rather than failing.
            Dim Value As New StringBuilder(1024)
            '指定されたセクションのキー設定を文字列で取得する
            GetPrivateProfileString(strAppName, strKeyName, "", Value, Value.Capacity, strFileName)
            ' The API writes a terminating null into the buffer, and ToString stops there, so only
            ' the value text is returned.
            strRet = Value.ToString
        Catch ex As Exception
            ' On any exception the message is shown and strRet keeps "", so callers continue as if
            ' the key were empty.
            comfn.MessageBoxShow(ex.Message, "clsIniFile.ReadIni()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Returns the API result as text: "0" for failure and another number for success. On an
    ''' exception it returns "", so no caller can confuse this with either result.
    ''' </summary>
    Public Shared Function WriteIni(ByVal strAppName As String, ByVal strKeyName As String, ByVal strValue As String, ByVal strFileName As String) As String
        Dim ret As String = ""

        Try
            Dim Value As New StringBuilder(1024)
            '指定されたセクションのキー設定値を書き込む
            ret = WritePrivateProfileString(strAppName, strKeyName, strValue, strFileName).ToString
        Catch ex As Exception
            ' Exceptions are reported here and not rethrown, so the Exec subs log the change even
            ' when it was not written.
            comfn.MessageBoxShow(ex.Message, "clsIniFile.WriteIni()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
        ' The Exec subs ignore this return value, so a failed write is not detected there.
        Return ret
    End Function

    ''' <summary>
    ''' Prefixes ";" to every line in the named section whose key matches strKey, comparing section
    ''' and key names case-insensitively. Every block with that section header is treated the same
    ''' way, and lines outside the section are untouched.
    ''' </summary>
    Private Shared Function CommentOutKey(ByVal strBody As String, ByVal strSection As String, ByVal strKey As String) As String
        ' Splitting on LF alone leaves any CR at the end of each line, so joining with LF
        ' afterward restores the original CRLF endings.
        Dim lines() As String = strBody.Split(ControlChars.Lf)
        Dim bInSection As Boolean = False
        For n As Integer = 0 To lines.Length - 1
            Dim t As String = lines(n).Trim()
            ' A trimmed line counts as a section header when it starts with "[" and contains "]".
            ' The name between them sets bInSection for all lines up to the next header.
            If t.StartsWith("[") AndAlso t.Contains("]") Then
                ' Example: "[ Sec ]" yields "Sec", which matches strSection "sec" because the
                ' third argument makes the comparison case-insensitive.
                bInSection = String.Compare(t.Substring(1, t.IndexOf("]"c) - 1).Trim(), strSection, True) = 0
            ElseIf bInSection AndAlso t.Contains("=") AndAlso String.Compare(t.Substring(0, t.IndexOf("="c)).Trim(), strKey, True) = 0 Then
                ' A line already commented out starts with ";", so its key text reads ";Key" and
                ' no longer matches, and a second run does not add another ";". The original
                ' untrimmed line is kept after the prefix.
                lines(n) = ";" & lines(n)
            End If
        Next
        ' For "[Sec]\r\nKey=1\r\n" with section "Sec" and key "key", the result is
        ' "[Sec]\r\n;Key=1\r\n".
        Return String.Join(vbLf, lines)
    End Function

    ''' <summary>
    ''' Runs the INI_* entries, then the drs.ini rewrite and the optional MasVer update. Any
    ''' exception stops all remaining work; it is shown and not rethrown.
    ''' </summary>
    Public Shared Sub ExecIniFile()
        Try
            Dim i, vI_LoopCount As Integer
            Dim vFileNo As String 'ファイル通し番号
            Dim vFileName As String 'ファイル名
            Dim vAction As String 'アクション
            Dim vSection As String 'セクション名
            Dim vKey As String 'キー
            Dim vValue As String
            Dim Exec As Boolean

            'iniファイル
            vI_LoopCount = ToNumber(InstallerXml.ReadInstallerXml("INI_LOOP_COUNT"))
            ' A zero count leaves the sub before the drs.ini rewrite and the MasVer step as well,
            ' not only before the entry loop.
            If vI_LoopCount = 0 Then
                Log.Write("EXEC_INI = SKIP （ <INI_LOOP_COUNT> = 0 のため）" & NowDateTime())
                Exit Sub
            End If
            Log.Write("EXEC_INI = START " & NowDateTime())
            ' Entries are numbered from 1, so INI_LOOP_COUNT must equal the highest entry number;
            ' entries past it are never read.
            For i = 1 To vI_LoopCount
                ' Format pads to two digits, so i = 1 gives "01" and the tags read are
                ' INI_FILE_NAME_01 and so on, while i = 100 gives "100".
                vFileNo = Format(i, "00")
                ' File names in the configuration are relative to gstrDrsDir.
                vFileName = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("INI_FILE_NAME_" & vFileNo)
                vAction = InstallerXml.ReadInstallerXml("INI_ACTION_" & vFileNo)
                vSection = InstallerXml.ReadInstallerXml("INI_SECTION_" & vFileNo)
                vKey = InstallerXml.ReadInstallerXml("INI_KEY_" & vFileNo)
                vValue = InstallerXml.ReadInstallerXml("INI_VALUE_" & vFileNo)
                ' Shows the file being processed on the main form while the entries run.
                frmMain.lblMsg.Text = "iniファイルを書き換え中...  " & vFileName

                ' Exec set to True means "skip this entry", not "execute it".
                Exec = False
                'スキップ：【M_WORK_HOKEN】の【GetU】の【PRINTNYUGAITAHOKENSENTAKUCOMMENT】
                If LCase(vSection) = "getu" And
                    LCase(vKey) = "printnyugaitahokensentakucomment" Then
                    ' Only this one section/key pair, compared case-insensitively, is skipped, and
                    ' only when getHomedat(5) returns exactly this text.
                    If SystemIO.getHomedat(5) = "100,457,1" Then
                        Exec = True
                        Log.Write("[skip] " & vFileName & " [" & vSection & "] " & vKey & " = " & vValue)
                    End If
                End If
                ' Action codes are compared as exact strings, so an unknown or empty code does
                ' nothing and writes no log line.
                If Not Exec Then
                    Select Case vAction
                            '上書き
                        Case "0"
                            ' Action 0 overwrites the value; WritePrivateProfileString creates the
                            ' section, the key, or the file when they do not exist.
                            WriteIni(vSection, vKey, vValue, vFileName)
                            Log.Write("[変更] " & vFileName & " [" & vSection & "] " & vKey & " = " & vValue)
                            '追記
                        Case "1"
                            ' Action 1 appends with no separator: an old value "A,B" with vValue
                            ' ",C" becomes "A,B,C", so any delimiter must be part of vValue.
                            Dim mOldValues As String = ReadIni(vSection, vKey, vFileName)
                            WriteIni(vSection, vKey, mOldValues & vValue, vFileName)
                            Log.Write("[追記] " & vFileName & " [" & vSection & "] " & vKey & " = " & vValue)
                            '追加
                        Case "2"
                            ' Action 2 stores vValue under the first free key name among vKey,
                            ' vKey1, vKey2 … vKey98, trying 99 names in all.
                            Dim mIndex As Integer = 0
                            Dim mKey As String = ""
                            ' mIndex is incremented before the test, so the last pass checks
                            ' vKey98 and the loop then ends with mIndex = 99. If all 99 names hold
                            ' values, nothing is written and nothing is logged.
                            Do While mIndex <> 99
                                If mIndex = 0 Then
                                    mKey = vKey
                                Else
                                    mKey = vKey & mIndex.ToString
                                End If
                                mIndex = mIndex + 1

                                ' A key holding an empty value also reads as "", so it counts as
                                ' free and is overwritten.
                                If ReadIni(vSection, mKey, vFileName) = "" Then
                                    '追加
                                    WriteIni(vSection, mKey, vValue, vFileName)
                                    Log.Write("[追加] " & vFileName & " [" & vSection & "] " & mKey & " = " & vValue)
                                    Exit Do
                                End If
                            Loop
                            '削除
                        Case "3"
                            ' Action 3 passes Nothing as the value, which removes the key.
                            WriteIni(vSection, vKey, Nothing, vFileName)
                            Log.Write("[削除] " & vFileName & " [" & vSection & "] " & vKey)
                            'セクション削除
                        Case "4"
                            ' Action 4 passes Nothing as the key, which removes the whole section.
                            WriteIni(vSection, Nothing, Nothing, vFileName)
                            Log.Write("[削除] " & vFileName & " [" & vSection & "] ")
                            'キーが存在しない場合は追加
                        Case "5"

                            ' This comparison is case-sensitive, so the purge runs only for
                            ' exactly "wtest1" and "USEDEALOBJ".
                            If vSection = "wtest1" And
                                vKey = "USEDEALOBJ" Then
                                '「UseDealObj」と「USEDEAL0BJ」はiniに定義する場所が離れていて、どっちかが上書きされていた。
                                '数回に１回は起動のたびに「レセプトの対象レセプトが選択されていなかったので、自動的に選択状態にしました」が表示されるため、一旦片方をパージする
                                Dim mWork As String
                                ' The second character from the end here is the digit zero, unlike
                                ' in vKey.
                                mWork = "USEDEAL0BJ"
                                If ReadIni(vSection, mWork, vFileName) <> "" Then
                                    WriteIni(vSection, mWork, Nothing, vFileName)
                                    Log.Write("[削除] " & vFileName & " [" & vSection & "] " & mWork)
                                End If

                                ' Profile key lookup ignores case, so this name also matches a
                                ' "USEDEALOBJ" key and deletes it. The add-if-absent check below
                                ' then writes vKey again with vValue.
                                mWork = "UseDealObj"
                                If ReadIni(vSection, mWork, vFileName) <> "" Then
                                    WriteIni(vSection, mWork, Nothing, vFileName)
                                    Log.Write("[削除] " & vFileName & " [" & vSection & "] " & mWork)
                                End If
                            End If

                            ' Action 5 writes only when the key reads as "", so an existing
                            ' non-empty value is kept.
                            If ReadIni(vSection, vKey, vFileName) = "" Then
                                WriteIni(vSection, vKey, vValue, vFileName)
                                Log.Write("[追加] " & vFileName & " [" & vSection & "] " & vKey & " = " & vValue)
                            End If
                            '指定文字間を削除（他のiniを参照してインポートを作りこんでいるため削除必要）
                            ' 　例）CANCEL と FINISHBUTTONの間（HELPCUSTOM）を削除
                        Case "6"
                            Dim arrValue() As String
                            Dim iStart, iEnd As Integer
                            ' vValue must contain "|"; without it arrValue(1) throws, and the
                            ' outer Catch ends the whole run.
                            arrValue = vValue.Split("|"c)
                            Dim sr As StreamReader = New StreamReader(vFileName, Encoding.GetEncoding("shift_jis"))
                            'すべてのテキストを読み込む
                            Dim vBody As String = sr.ReadToEnd()
                            '閉じる
                            sr.Close()
                            iStart = 0 : iEnd = 0
                            ' iStart is the 0-based index of the start text and iEnd the
                            ' 1-based position just past the end text. For
                            ' "abcSTARTxyzENDtail" with "START|END": iStart = 3, iEnd = 12 + 3
                            ' = 15, and the result is "abc" & CRLF CRLF & "tail". Both markers
                            ' go along with the text between them. If the start or the end text
                            ' is absent the file is left alone. An empty end text removes
                            ' everything from the start text to the end of the file.
                            iStart = InStr(vBody, arrValue(0), CompareMethod.Binary) - 1
                            ' InStr is 1-based and returns 0 when the text is absent, so iEnd
                            ' stays 0 in that case; it is also left at 0 when the end text is
                            ' empty.
                            If arrValue(1) <> "" AndAlso InStr(vBody, arrValue(1), CompareMethod.Binary) <> 0 Then iEnd = InStr(vBody, arrValue(1), CompareMethod.Binary) + Len(arrValue(1))
                            If iStart <> -1 AndAlso (arrValue(1) = "" OrElse iEnd <> 0) Then
                                Dim s1, s2 As String
                                s2 = "" : s1 = Mid(vBody, 1, iStart)
                                If iEnd <> 0 Then s2 = Mid(vBody, iEnd)
                                Dim s As String = ""
                                s = s1 & vbCrLf & vbCrLf & s2

                                Dim sw As StreamWriter = New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                '書き込み
                                sw.Write(s)
                                '閉じる
                                sw.Close()
                                ' The file is rewritten and logged only when the markers were
                                ' found as described above; otherwise this entry changes nothing
                                ' and logs nothing.
                                Log.Write("[削除] " & vFileName & " (" & arrValue(0) & "～" & arrValue(1) & ") ")
                            End If
                            '末尾にファイル追加 (|区切りで2つまで)
                        Case "7"
                            ' Action 7 inserts a file from gstrCdDrive before a mark text in the
                            ' target file; vValue must hold "added file|mark" with the "|"
                            ' present.
                            Dim arrValue() As String
                            Dim AddFileName, MarkWord As String
                            Dim iStart As Integer = 0
                            arrValue = vValue.Split("|"c)
                            ' The added file is resolved against gstrCdDrive, not gstrDrsDir.
                            AddFileName = gstrCdDrive & "\" & arrValue(0)
                            MarkWord = arrValue(1)
                            Dim sr As StreamReader = New StreamReader(vFileName, Encoding.GetEncoding("shift_jis"))
                            'すべてのテキストを読み込む
                            Dim vBody As String = sr.ReadToEnd()
                            '閉じる
                            sr.Close()
                            ' With an empty mark text iStart stays 0, and the branch below appends
                            ' the added file at the end of the body.
                            If MarkWord <> "" Then
                                iStart = InStr(vBody, MarkWord, CompareMethod.Binary) - 1
                            End If
                            ' ファイル内に指定文字が見つかった場合、マーク位置に追加する
                            If iStart <> -1 Then
                                Dim s1, s2, s As String
                                s1 = "" : s2 = "" : s = ""
                                ' InStr is 1-based, so iStart is the count of characters before
                                ' the mark. For "X\r\n[END]" and mark "[END]", iStart = 3, s1 =
                                ' "X\r\n" and s2 = "[END]", so the mark stays after the inserted
                                ' text.
                                If iStart <> 0 Then
                                    s1 = Mid(vBody, 1, iStart)
                                    s2 = Mid(vBody, iStart + 1)
                                Else
                                    s1 = Mid(vBody, 1)
                                End If

                                Dim s3 As String = ""
                                Dim arrValueRN() As String
                                Dim CRLFCount As Integer = 0
                                ' Rebuilds s1 with runs of blank lines capped at two. For the
                                ' lines "a", "", "", "", "b" the third blank line is dropped,
                                ' giving "a\r\n\r\n\r\nb".
                                arrValueRN = s1.Split(New String() {vbCrLf}, StringSplitOptions.None)
                                For Each str As String In arrValueRN
                                    If str.Trim() <> "" Then
                                        s3 = s3 & vbCrLf & str
                                        CRLFCount = 0
                                    Else
                                        CRLFCount = CRLFCount + 1
                                        If CRLFCount <= 2 Then
                                            s3 = s3 & vbCrLf & str
                                        End If

                                    End If
                                Next
                                ' Each kept line was added with a leading CRLF, so the first one
                                ' is removed. Split always yields at least one element, so s3 is
                                ' never shorter than CRLF here.
                                s3 = s3.Substring(vbCrLf.Length)

                                ' The added file is read as Shift-JIS; a missing file throws and
                                ' the outer Catch ends the run.
                                Dim sr2 As StreamReader = New StreamReader(AddFileName, Encoding.GetEncoding("shift_jis"))
                                'すべてのテキストを読み込む
                                Dim vBody2 As String = sr2.ReadToEnd()
                                '閉じる
                                sr2.Close()

                                Dim s4 As String

                                ' The layout is the cleaned text before the mark, one CRLF, the
                                ' added file, a blank line, then the mark and everything after it.
                                s4 = s3 & vbCrLf & vBody2 & vbCrLf & vbCrLf & s2

                                Dim sw As StreamWriter = New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                '書き込み
                                sw.Write(s4)
                                '閉じる
                                sw.Close()
                                Log.Write("[追加] " & vFileName & " (" & AddFileName & ") ")
                            End If
                            '指定文字間を削除（セクション削除が併用できないため２行削除）
                        Case "8"
                            ' Action 8 runs only when the key reads non-empty, so a key with an
                            ' empty value is left as is.
                            If ReadIni(vSection, vKey, vFileName) <> "" Then
                                Dim vBody As String = ""
                                Using sr As New StreamReader(vFileName, Encoding.GetEncoding("shift_jis"))
                                    'すべてのテキストを読み込む
                                    vBody = sr.ReadToEnd()
                                    sr.Close()
                                    sr.Dispose()
                                End Using
                                ' strSearch is used only for the log line; CommentOutKey does the
                                ' matching by section and key.
                                Dim strSearch As String = vKey & "="
                                'キーが存在していたら、キーを削除（行をコメントに変換）
                                vBody = CommentOutKey(vBody, vSection, vKey)
                                Using sw As New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                    '書き込み
                                    sw.Write(vBody)
                                    '閉じる
                                    sw.Close()
                                    sw.Dispose()
                                End Using
                                ' Logs the key as it now appears, with a ";" in front.
                                Log.Write("[削除] " & vFileName & " [" & vSection & "] " & vKey & " ⇒ ;" & strSearch)
                            End If

                    End Select
                End If
            Next


            ' Reading and writing the same file at once is not possible, so the edited lines go to
            ' $drs.ini, which is then copied over drs.ini. This runs after every entry loop that
            ' was not skipped.
            Using sr As New StreamReader(gstrDrsDir & "\win3\drs.ini", System.Text.Encoding.GetEncoding("Shift-JIS"))
                Using sw As New StreamWriter(gstrDrsDir & "\win3\$drs.ini", False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    Dim strBefore As String = ""
                    Dim str As String = ""
                    While sr.Peek() > -1
                        str = sr.ReadLine()
                        strBefore = str
                        ' Lines whose lowercase text contains "byoinshurui" get "Kikan" or,
                        ' failing that, "KIKAN" replaced by "kikan". Only the first variant found
                        ' is replaced, and only those lines are logged.
                        If InStr(LCase(str), "byoinshurui", CompareMethod.Binary) <> 0 Then
                            If InStr(str, "Kikan", CompareMethod.Binary) <> 0 Then
                                str = str.Replace("Kikan", "kikan")
                                Log.Write("[置換] " & strBefore & " → " & str)
                            ElseIf InStr(str, "KIKAN", CompareMethod.Binary) <> 0 Then
                                str = str.Replace("KIKAN", "kikan")
                                Log.Write("[置換] " & strBefore & " → " & str)
                            End If
                        End If
                        ' WriteLine ends every line with the platform newline, so all lines of the
                        ' rewritten file end in CRLF whatever they had before.
                        sw.WriteLine(str)
                    End While
                    sw.Close()
                End Using
                sr.Close()
            End Using
            ' The last argument is passed as True; what FileCopy does with it is decided inside
            ' SystemIO.
            SystemIO.FileCopy(gstrDrsDir & "\win3\$drs.ini", gstrDrsDir & "\win3\drs.ini", "", True)

            ' M_MASVER にあらかじめ番号を追加する処理
            ' < 更新手順 >
            ' 　①現在のM_MASVERのMAX値を取得
            ' 　②MAX値に【ORA_MASVER_ADD_COUNT】件分加算したバージョン番号を【MasVer】の【MAX_VER_NUM】に書き込む

            If ToNumber(InstallerXml.ReadInstallerXml("EXEC_UPDATE_SERVER")) >= 1 Then
                Log.Write("-----     ↓ MasVer      -----")
                Dim MasVerAddCount As Integer
                Dim intMax_ku_mast As Integer = 20
                Dim ku_mast, kusuri, logic As Integer
                ku_mast = 0 : kusuri = 0 : logic = 0
                ' UseODBC chooses which lookup supplies the three numbers: 1 uses OraGetNumber and
                ' any other value uses M16GetNumber.
                Dim UseODBC As Integer = CInt(ToNumber(ReadIni("dbman", "UseODBC", gstrDrsDir & "\win3\drs.ini")))

                ' Each returned number is reduced by 1 before comparison.
                If UseODBC = 1 Then
                    logic = clsUpdateServer.OraGetNumber("logic") - 1
                    ku_mast = clsUpdateServer.OraGetNumber("ku_mast") - 1
                    kusuri = clsUpdateServer.OraGetNumber("kusuri") - 1
                Else
                    logic = CommonModule.clsUpdateServer.M16GetNumber("logic", False) - 1
                    ku_mast = CommonModule.clsUpdateServer.M16GetNumber("ku_mast", False) - 1
                    kusuri = CommonModule.clsUpdateServer.M16GetNumber("kusuri", False) - 1
                End If
                Log.Write("ku_mast=" & ku_mast.ToString)
                Log.Write("kusuri=" & kusuri.ToString)
                Log.Write("logic=" & logic.ToString)

                ' Takes the largest of the three values. For logic 9, ku_mast 14 and kusuri 11,
                ' intMax_ku_mast becomes 14; the starting value of 20 is always replaced.
                intMax_ku_mast = logic
                If intMax_ku_mast < ku_mast Then
                    intMax_ku_mast = ku_mast
                End If
                If intMax_ku_mast < kusuri Then
                    intMax_ku_mast = kusuri
                End If
                Log.Write("最大値=" & intMax_ku_mast.ToString)

                ' When the maximum is 0, MAX_VER_NUM is left alone.
                If intMax_ku_mast <> 0 Then
                    ' A missing key reads as "" here, and the code below treats that value as "key
                    ' not yet present".
                    Dim MobileMasVer As Integer = CInt(ToNumber(ReadIni("MasVer", "MAX_VER_NUM", gstrDrsDir & "\win3\DRS.ini")))
                    Log.Write("MAX_VER_NUM現在値=" & MobileMasVer.ToString)

                    ' A missing or zero ORA_MASVER_ADD_COUNT falls back to 2.
                    MasVerAddCount = ToNumber(InstallerXml.ReadInstallerXml("ORA_MASVER_ADD_COUNT"))
                    If MasVerAddCount = 0 Then
                        MasVerAddCount = 2
                    End If
                    ' MAX_VER_NUM only ever grows: with maximum 14 and add count 2, a current
                    ' value of 15 becomes 16, while 16 or more is kept.
                    If MobileMasVer < intMax_ku_mast + MasVerAddCount Then
                        intMax_ku_mast = intMax_ku_mast + MasVerAddCount '②　最大値に+2する
                        ' A key that exists is updated in place; otherwise the section is inserted
                        ' by hand so it lands at a chosen spot in the file.
                        If IniFile.ReadIni("MasVer", "MAX_VER_NUM", gstrDrsDir & "\win3\DRS.ini") <> "" Then
                            IniFile.WriteIni("MasVer", "MAX_VER_NUM", intMax_ku_mast.ToString, gstrDrsDir & "\win3\DRS.ini")
                            Log.Write("[変更]  " & "[MasVer]" & "MAX_VER_NUM=" & MobileMasVer.ToString & " → " & intMax_ku_mast.ToString)
                        Else
                            'キーが存在しない場合
                            Dim chnFile As String = ""
                            Dim strTail As String = ""
                            Dim bTail As Boolean = False
                            ' Lines before the first line whose trimmed lowercase text contains
                            ' ";drs.iniの管理設定" are copied to chnFile. The [MasVer] block is then
                            ' added, and that line and every later one go to strTail.
                            Using sr As StreamReader = New StreamReader(gstrDrsDir & "\win3\drs.ini", Encoding.GetEncoding("Shift-JIS"))
                                While sr.Peek() > -1
                                    Dim strTemp As String = sr.ReadLine()
                                    ' If no such line exists, bTail never turns True, strTail
                                    ' stays empty and the file is rewritten without a [MasVer]
                                    ' section.
                                    If strTemp.ToLower.Trim.Contains(";drs.iniの管理設定") Then
                                        bTail = True
                                    End If
                                    If bTail Then
                                        If strTail = "" Then
                                            chnFile = chnFile & vbCrLf
                                            chnFile = chnFile & "[MasVer]" & vbCrLf
                                            chnFile = chnFile & "MAX_VER_NUM=" & intMax_ku_mast.ToString & vbCrLf
                                            chnFile = chnFile & vbCrLf
                                        End If
                                        strTail = strTail & strTemp & vbCrLf
                                    Else
                                        chnFile = chnFile & strTemp & vbCrLf
                                    End If
                                End While
                                sr.Close()
                            End Using

                            ' The extra CRLF leaves a further blank line between the inserted
                            ' block and the tail.
                            Using sw As New StreamWriter(gstrDrsDir & "\win3\drs.ini", False, System.Text.Encoding.GetEncoding("shift_jis"))
                                '書き込み
                                sw.Write(chnFile & vbCrLf & strTail)
                                '閉じる
                                sw.Close()
                            End Using
                            Log.Write("[追加]  " & "[MasVer]" & "MAX_VER_NUM=" & intMax_ku_mast.ToString)
                        End If
                    End If
                End If

                Log.Write("-----     ↑ MasVer      -----")
            End If

            Log.Write("EXEC_INI = END " & NowDateTime())

        Catch ex As Exception

            ' Any exception in the loop or in the later steps lands here, so later entries and
            ' steps are not run.
            comfn.MessageBoxShow(ex.Message, "clsIniFile.ExecIniFile()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the ONLINESK_INI_* entries with the same action codes as ExecIniFile, but without
    ''' its one skip rule or the wtest1 purge. Each target file is converted to Shift-JIS before the
    ''' action and back to UTF-8 after it.
    ''' </summary>
    Public Shared Sub ExecOnlineSKIniFile()
        Try
            Dim i, vI_LoopCount As Integer
            Dim vFileNo As String 'ファイル通し番号
            Dim vFileName As String 'ファイル名
            Dim vAction As String 'アクション
            Dim vSection As String 'セクション名
            Dim vKey As String 'キー
            Dim vValue As String
            'OnlineSK.ini
            vI_LoopCount = ToNumber(InstallerXml.ReadInstallerXml("ONLINESK_INI_LOOP_COUNT"))
            ' A zero count skips every entry.
            If vI_LoopCount = 0 Then
                Log.Write("EXEC_ONLINESK_INI = SKIP （ <ONLINESK_INI_LOOP_COUNT> = 0 のため）" & NowDateTime())
                Exit Sub
            End If
            Log.Write("EXEC_ONLINESK_INI = START " & NowDateTime())
            ' The round trip happens per entry, so several entries for one file convert it back
            ' and forth once each.
            For i = 1 To vI_LoopCount
                vFileNo = Format(i, "00")
                vFileName = gstrDrsDir & "\" & InstallerXml.ReadInstallerXml("ONLINESK_INI_FILE_NAME_" & vFileNo)
                vAction = InstallerXml.ReadInstallerXml("ONLINESK_INI_ACTION_" & vFileNo)
                vSection = InstallerXml.ReadInstallerXml("ONLINESK_INI_SECTION_" & vFileNo)
                vKey = InstallerXml.ReadInstallerXml("ONLINESK_INI_KEY_" & vFileNo)
                vValue = InstallerXml.ReadInstallerXml("ONLINESK_INI_VALUE_" & vFileNo)

                'OnlineSK.iniはUTF-8のため、UTF-8 ⇒ SHIFT-JISに変換しないと読めない
                Dim vBody As String = ""
                ' The file must exist; a missing file throws here, before any action, and the
                ' outer Catch ends the run.
                Using sr As New StreamReader(vFileName, Encoding.GetEncoding("UTF-8"))
                    'すべてのテキストを読み込む
                    vBody = sr.ReadToEnd()
                    sr.Close()
                End Using
                ' After this rewrite, the ANSI profile calls and the Shift-JIS readers below work
                ' on the same bytes.
                Using sw As New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    '書き込み
                    sw.Write(vBody)
                    '閉じる
                    sw.Close()
                End Using
                Log.Write("[UTF-8 → SHIFT-JIS] " & vFileName)

                frmMain.lblMsg.Text = "OnlineSK.iniファイルを書き換え中...  " & vFileName

                ' As in ExecIniFile, an unknown action code does nothing, but the file is still
                ' converted back to UTF-8 below.
                Select Case vAction
                        '上書き
                    Case "0"
                        WriteIni(vSection, vKey, vValue, vFileName)
                        Log.Write("[変更] " & vFileName & " [" & vSection & "] " & vKey & " = " & vValue)
                        '追記
                    Case "1"
                        Dim mOldValues As String = ReadIni(vSection, vKey, vFileName)
                        WriteIni(vSection, vKey, mOldValues & vValue, vFileName)
                        Log.Write("[追記] " & vFileName & " [" & vSection & "] " & vKey & " = " & vValue)
                        '追加
                    Case "2"
                        Dim mIndex As Integer = 0
                        Dim mKey As String = ""
                        Do While mIndex <> 99
                            If mIndex = 0 Then
                                mKey = vKey
                            Else
                                mKey = vKey & mIndex.ToString
                            End If
                            mIndex = mIndex + 1

                            If ReadIni(vSection, mKey, vFileName) = "" Then
                                '追加
                                WriteIni(vSection, mKey, vValue, vFileName)
                                Log.Write("[追加] " & vFileName & " [" & vSection & "] " & mKey & " = " & vValue)
                                Exit Do
                            End If
                        Loop
                        '削除
                    Case "3"
                        WriteIni(vSection, vKey, Nothing, vFileName)
                        Log.Write("[削除] " & vFileName & " [" & vSection & "] " & vKey)
                        'セクション削除
                    Case "4"
                        WriteIni(vSection, Nothing, Nothing, vFileName)
                        Log.Write("[削除] " & vFileName & " [" & vSection & "] ")
                        'キーが存在しない場合は追加
                    Case "5"
                        ' Action 5 here has no special handling for wtest1/USEDEALOBJ and writes
                        ' only when the key reads as "".
                        If ReadIni(vSection, vKey, vFileName) = "" Then
                            WriteIni(vSection, vKey, vValue, vFileName)
                            Log.Write("[追加] " & vFileName & " [" & vSection & "] " & vKey & " = " & vValue)
                        End If
                        '指定文字間を削除（他のiniを参照してインポートを作りこんでいるため削除必要）
                        ' 　例）CANCEL と FINISHBUTTONの間（HELPCUSTOM）を削除
                    Case "6"
                        Dim arrValue() As String
                        Dim iStart, iEnd As Integer
                        arrValue = vValue.Split("|"c)
                        Dim sr As StreamReader = New StreamReader(vFileName, Encoding.GetEncoding("shift_jis"))
                        'すべてのテキストを読み込む
                        vBody = sr.ReadToEnd()
                        '閉じる
                        sr.Close()
                        iStart = 0 : iEnd = 0
                        ' Same marker rules as action 6 in ExecIniFile: both markers and the text
                        ' between them are removed, and the file is left unchanged unless they are
                        ' found.
                        iStart = InStr(vBody, arrValue(0), CompareMethod.Binary) - 1
                        If arrValue(1) <> "" AndAlso InStr(vBody, arrValue(1), CompareMethod.Binary) <> 0 Then iEnd = InStr(vBody, arrValue(1), CompareMethod.Binary) + Len(arrValue(1))
                        If iStart <> -1 AndAlso (arrValue(1) = "" OrElse iEnd <> 0) Then
                            Dim s1, s2 As String
                            s2 = "" : s1 = Mid(vBody, 1, iStart)
                            If iEnd <> 0 Then s2 = Mid(vBody, iEnd)
                            Dim s As String = ""
                            s = s1 & vbCrLf & vbCrLf & s2

                            Dim sw As StreamWriter = New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                            '書き込み
                            sw.Write(s)
                            '閉じる
                            sw.Close()
                            Log.Write("[削除] " & vFileName & " (" & arrValue(0) & "～" & arrValue(1) & ") ")
                        End If
                        '末尾にファイル追加 (|区切りで2つまで)
                    Case "7"
                        Dim arrValue() As String
                        Dim AddFileName, MarkWord As String
                        Dim iStart As Integer
                        arrValue = vValue.Split("|"c)
                        AddFileName = gstrCdDrive & "\" & arrValue(0)
                        MarkWord = arrValue(1)
                        Dim sr As StreamReader = New StreamReader(vFileName, Encoding.GetEncoding("shift_jis"))
                        'すべてのテキストを読み込む
                        vBody = sr.ReadToEnd()
                        '閉じる
                        sr.Close()
                        ' Starting at -1 means an empty mark text takes the append-at-end branch
                        ' below, which reads the added file as UTF-8.
                        iStart = -1
                        If MarkWord <> "" Then
                            iStart = InStr(vBody, MarkWord, CompareMethod.Binary) - 1
                        End If
                        ' ファイル内に指定文字が見つかった場合、マーク位置に追加する
                        If iStart <> -1 Then
                            Dim s1, s2, s As String
                            s1 = "" : s2 = "" : s = ""
                            ' A mark found at the very start gives iStart 0 and falls to the Else
                            ' branch, so the whole body goes into s1 and the added file ends up
                            ' after it.
                            If iStart <> 0 Then
                                s1 = Mid(vBody, 1, iStart)
                                s2 = Mid(vBody, iStart + 1)
                            Else
                                s1 = Mid(vBody, 1)
                            End If

                            Dim s3 As String = ""
                            Dim arrValueRN() As String
                            Dim CRLFCount As Integer = 0
                            arrValueRN = s1.Split(New String() {vbCrLf}, StringSplitOptions.None)
                            For Each str As String In arrValueRN
                                If str.Trim() <> "" Then
                                    s3 = s3 & vbCrLf & str
                                    CRLFCount = 0
                                Else
                                    CRLFCount = CRLFCount + 1
                                    If CRLFCount <= 2 Then
                                        s3 = s3 & vbCrLf & str
                                    End If

                                End If
                            Next
                            s3 = s3.Substring(vbCrLf.Length)

                            Dim sr2 As StreamReader = New StreamReader(AddFileName, Encoding.GetEncoding("shift_jis"))
                            'すべてのテキストを読み込む
                            Dim vBody2 As String = sr2.ReadToEnd()
                            '閉じる
                            sr2.Close()

                            Dim s4 As String

                            s4 = s3 & vbCrLf & vBody2 & vbCrLf & vbCrLf & s2

                            Dim sw As StreamWriter = New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                            '書き込み
                            sw.Write(s4)
                            '閉じる
                            sw.Close()
                            Log.Write("[追加] " & vFileName & " (" & AddFileName & ") ")
                        Else
                            ' When the mark text is empty or not found, the added file is appended
                            ' after the whole body, separated by a blank line.
                            Dim s1, s2, s As String
                            s1 = vBody
                            s2 = ""
                            ' The added file is read as UTF-8 in this branch but as Shift-JIS in
                            ' the mark branch above.
                            Using sr2 As New StreamReader(AddFileName, Encoding.GetEncoding("UTF-8"))
                                'すべてのテキストを読み込む
                                s2 = sr2.ReadToEnd()
                                sr2.Close()
                                sr2.Dispose()
                            End Using
                            s = s1 & vbCrLf & vbCrLf & s2

                            Using sw As New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                '書き込み
                                sw.Write(s)
                                '閉じる
                                sw.Close()
                            End Using
                            Log.Write("[追加] " & vFileName & " (" & AddFileName & ") ")
                        End If
                        '指定文字間を削除（セクション削除が併用できないため２行削除）
                    Case "8"
                        ' Same comment-out behaviour as action 8 in ExecIniFile, applied to the
                        ' Shift-JIS copy.
                        If ReadIni(vSection, vKey, vFileName) <> "" Then
                            vBody = ""
                            Using sr As New StreamReader(vFileName, Encoding.GetEncoding("shift_jis"))
                                'すべてのテキストを読み込む
                                vBody = sr.ReadToEnd()
                                sr.Close()
                                sr.Dispose()
                            End Using
                            Dim strSearch As String = vKey & "="
                            'キーが存在していたら、キーを削除（行をコメントに変換）
                            vBody = CommentOutKey(vBody, vSection, vKey)
                            Using sw As New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                '書き込み
                                sw.Write(vBody)
                                '閉じる
                                sw.Close()
                                sw.Dispose()
                            End Using
                            Log.Write("[削除] " & vFileName & " [" & vSection & "] " & vKey & " ⇒ ;" & strSearch)
                        End If

                End Select

                'OnlineSK.iniはUTF-8のため、SHIFT-JIS ⇒ UTF-8に変換しないと動作しない
                vBody = ""
                ' Reads back whatever the action left, including text written by the profile API
                ' and by StreamWriter, so that it can be saved as UTF-8.
                Using sr As New StreamReader(vFileName, Encoding.GetEncoding("shift_jis"))
                    'すべてのテキストを読み込む
                    vBody = sr.ReadToEnd()
                    sr.Close()
                End Using
                ' The file ends up in UTF-8 even when the action did nothing.
                Using sw As New StreamWriter(vFileName, False, System.Text.Encoding.GetEncoding("UTF-8"))
                    '書き込み
                    sw.Write(vBody)
                    '閉じる
                    sw.Close()
                End Using
                Log.Write("[SHIFT-JIS → UTF-8] " & vFileName)
            Next

            Log.Write("EXEC_ONLINESK_INI = END " & NowDateTime())

        Catch ex As Exception

            ' An exception mid-entry can leave that file in Shift-JIS, because the conversion back
            ' to UTF-8 is skipped.
            comfn.MessageBoxShow(ex.Message, "clsIniFile.ExecOnlineSKIniFile()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Sub

End Class
