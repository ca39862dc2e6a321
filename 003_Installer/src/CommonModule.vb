' Holds the installer's shared state as public module fields, so every form and class reads and
' writes the same values: the configuration file path derived from the application directory, one
' shared instance each of the diagnostics, environment and update-server classes, file and table
' lists, and auto-execution flags. It also provides helpers that measure and slice strings by
' their Shift_JIS byte count rather than by character count. ShowMsg writes status text to the
' main form's label. Option Strict Off lets ToNumber pass an Object straight into Double.Parse
' through implicit conversion.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Module CommonModule

    '------------------------------------------------------------------------------------
    'グローバル変数
    '------------------------------------------------------------------------------------
    Public gstrErr As String        'エラーメッセージ
    '------------------------------------------------------------------------------------
    'ＩＮＩ名称定数
    '------------------------------------------------------------------------------------
    'AppTitle
    Public gstrAppTitle As String = My.Application.Info.Title      'アプリケーションの名称

    'AppPath
    Public gstrAppPath As String = My.Application.Info.DirectoryPath       'アプリケーションパス
    ''' <summary>
    ''' Built once, when the module is initialized, from the application directory; for a directory
    ''' C:\App the path is C:\App\Installer.xml.
    ''' </summary>
    Public gstrInstallerIniPath As String = gstrAppPath & "\Installer.xml"
    Public gblnRecovery As Boolean

    ''' <summary>
    ''' Each instance is created when the module is initialized and is shared by every caller, so
    ''' state held inside them persists across the whole run.
    ''' </summary>
    Public clsSystemDiagnostics As New clsSystemDiagnostics
    Public clsSystemEnvironment As New clsSystemEnvironment
    Public clsUpdateServer As New clsUpdateServer

    'ドクターズパート
    Public gstrDrsDirAry() As String = Nothing          'ドクターズ情報
    Public gstrRegSearchAry() As String = Nothing       'レジストリー検索パラメータ
    Public gstrDrsDir As String                         'ドクターズパス
    Public gstrCdDrive As String                        'CDドライブ
    Public gServerDrsDir As String                      'サーバー側のドクターズシステム情報ディレクトリ
    Public gstrCurrentDirectory As String = ""        'カレントディレクトリの保存用
    ''' <summary>
    ''' These list arrays start as Nothing, so code that reads them must check for Nothing before
    ''' indexing or looping.
    ''' </summary>
    Public gCopyFiles() As String = Nothing             'セットアップコピーファイル
    Public gCopyTables() As String = Nothing            'セットアップテーブルコピー情報
    Public gCopyDBUpdateFiles() As String = Nothing     'バージョナップコピーファイル
    Public gCopyDBUpdateTables() As String = Nothing    'バージョナップテーブルコピー情報
    Public gNewCopyFiles() As String = Nothing          '新規ドクターズ用コピーファイル
    Public gFailCopyFiles() As String = Nothing         'コピーを行わないファイル
    Public gCreateDirectory() As String = Nothing       '作成が必要なディレクトリ
    Public gstrHospCode As String = "" '病院コード
    Public gblnAutoExecute As Boolean = False    ' セットアップメニューの自動実行が行われたか判断する
    Public gblnAutoExecuteUpdAgent As Boolean = False    'アップデートエージェント更新メニューの自動実行が行われたか判断する
    Public gblnAutoExecuteUpdAgentNo As Boolean = False  '更新を行わないのフラグに応じた処理を行っ結果
    Public gblnAutoExecuteDBUpdate As Boolean = False    'バージョンナップコピーメニューの自動実行が行われたか判断する。
    Public gblnAutoExecuteDBUpdateOption As Boolean = False    'バージョンナップコピー時にオプション処理を自動実行した処理の結果
    Public gstrBackupDir As String     'バックアップ用ディレクトリ

    'ドクターズ本体のバックアップ対象ファイル　ByOは眼科、KuOは整形
    Public gUpdAgentBackupFilesByo() As String = {"BY_MASTE.DBF", "BYKICD.DBF", "BYOUMEI.DBF", "BYZMASTE.DBF"}
    Public gUpdAgentBackupFilesKus() As String = {"KU_MASTE.DBF", "KUM_EXYA.DBF", "KUSURI.DBF", "KUS_EXYA.DBF", "LOGIC.DBF"}


    '------------------------------------------------------------------------------------
    '関数名 : NowDateTime
    '機能 : 現在の時間を取得する関数
    '返り : 現在の時間(文字列)
    '作成 : 1997/08/05
    '変更 : 2002/12/28
    '------------------------------------------------------------------------------------
    Function NowDateTime() As String

        ' Preset to an empty string so that, if formatting fails, the caller still receives ""
        ' after the message box.
        NowDateTime = ""
        Try
            ' The " - " prefix lets the result be appended directly to a message; the date part is
            ' always 19 characters, so the result is 22.
            NowDateTime = " - " & Format(Now, "yyyy/MM/dd HH:mm:ss")
        Catch ex As Exception
            comfn.MessageBoxShow(ex.Message(), "mdlCom.NowDateTime()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "", 0, True)
        End Try
    End Function

    '------------------------------------------------------------------------------------
    '関数名 : ShowMsg
    '機能 : メッセージの表示とシステムにメッセージループを渡す
    '引数 : [in]     メッセージ文字列
    '返り :
    '作成 : 2002/12/12
    '------------------------------------------------------------------------------------
    Public Sub ShowMsg(ByVal strMsg As String)
        ' DoEvents lets the label repaint during long work on the UI thread, but it also processes
        ' any other queued events, such as button clicks, before returning.
        frmMain.lblMsg.Text = strMsg
        System.Windows.Forms.Application.DoEvents()
    End Sub

    '------------------------------------------------------------------------------------
    '関数名 : ToNumber
    '機能 : 文字列を数値に変換してから返す関数
    '引数 : varTarget   変換したい文字列
    '返り :  数値化した文字列
    '作成 : 1998/2/17
    '作成 : 1997/03/17
    '------------------------------------------------------------------------------------
    Public Function ToNumber(ByVal varTarget As Object) As Double
        Try
            ' Nothing and non-numeric text fail IsNumeric and give 0; the Catch turns any value
            ' IsNumeric accepts but Double.Parse rejects into 0 as well.
            If IsNumeric(varTarget) = True Then
                ToNumber = Double.Parse(varTarget)
            Else
                ToNumber = 0
            End If
        Catch
            ToNumber = 0
        End Try
    End Function

    '------------------------------------------------------------------------------------
    '関数名 : LenB
    '機能 : バイト数を求める関数
    '引数 : [in]     st_Value  バイト数を求める文字列
    '戻値 : バイト数  LenB
    '作成 : 2003/01/08
    '修正 : 2004/03/01 ＵTF-8の影響を受けないように修正
    '------------------------------------------------------------------------------------
    Public Function LenB(ByVal st_Value As String) As Integer
        ' ASCII characters count as 1 byte and full-width Japanese characters as 2, so "AB"
        ' followed by two kanji gives 6; a Nothing argument makes GetByteCount throw.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(st_Value)
    End Function

    '------------------------------------------------------------------------------------
    '関数名 : LeftB
    '機能 : 指定パイト数分の文字列を返す関数
    '引数 : [in]     st_Value  抽出対象の文字列
    '    : [in]     i_Length   抽出する大きさ(バイト数)
    '返り : 指定パイト数分の文字列 String
    '作成 : 2003/01/08
    '修正 : 2004/03/01 ＵTF-8の影響を受けないように修正
    '------------------------------------------------------------------------------------
    Public Function LeftB(ByVal st_Value As String, ByVal i_Length As Integer) As String
        Dim i_BKyte As Integer = 0
        Dim i_RetLen As Integer = i_Length

        ' A Nothing argument throws here at .Length rather than returning "".
        If st_Value.Length = 0 Then
            Return ""
        Else
            '先にByte数を取得
            i_BKyte = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(st_Value)

            ' The requested length is capped at the total byte count so GetChars never reads past
            ' the array; "ABC" with 10 returns "ABC". A cut that splits a double-byte character
            ' leaves the lone lead byte to the encoding's fallback instead of removing it, and a
            ' negative length throws.
            If i_BKyte < i_RetLen Then
                i_RetLen = i_BKyte
            End If

            'Byte配列に変換
            Dim bArray As Byte() = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(st_Value)

            '指定された文字数を返す
            Return New String(System.Text.Encoding.GetEncoding("Shift_JIS").GetChars(bArray, 0, i_RetLen))

        End If
    End Function

    '------------------------------------------------------------------------------------
    '関数名 : RightB
    '機能 : 指定パイト数分の文字列を返す関数
    '引数 : [in]     st_Value  抽出対象の文字列
    '    : [in]     i_Length   抽出する大きさ(バイト数)
    '返り : 指定パイト数分の文字列 String
    '作成 : 2003/01/08
    '修正 : 2004/03/01 ＵTF-8の影響を受けないように修正
    '------------------------------------------------------------------------------------
    Public Function RightB(ByVal st_Value As String, ByVal i_Length As Integer) As String
        Dim i_BKyte As Integer = 0
        Dim i_StaPos As Integer = 0
        Dim i_RetLen As Integer = i_Length

        If st_Value.Length = 0 Then
            Return ""
        Else
            '先にByte数を取得
            i_BKyte = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(st_Value)

            ' When the request covers the whole string the start stays 0; otherwise it is total
            ' minus requested, so "ABCDE" with 2 starts at byte 3 and returns "DE". The start can
            ' fall on the second byte of a double-byte character.
            If i_BKyte < i_RetLen Then
                i_RetLen = i_BKyte
            Else
                i_StaPos = i_BKyte - i_RetLen
            End If

            'Byte配列に変換
            Dim bArray As Byte() = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(st_Value)

            '指定された文字数を返す
            Return New String(System.Text.Encoding.GetEncoding("Shift_JIS").GetChars(bArray, i_StaPos, i_RetLen))

        End If
    End Function

    '------------------------------------------------------------------------------------
    '関数名 : MidB
    '機能 : 指定Byte数で、文字列を取り出す
    '引数 : [in]     stTarget  抽出対象の文字列
    '       [in]     iStart    開始位置(Byte)
    '       [in]     iByteSize 取り出し文字数(Byte)
    '返り : 指定パイト数分の文字列 String
    '作成 : 2004/03/0１
    '------------------------------------------------------------------------------------
    Public Function MidB(ByVal stTarget As String, ByVal iStart As Integer, ByVal iByteSize As Integer) As String
        Dim sjis As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim data() As Byte = sjis.GetBytes(stTarget)
        ' iStart is 1-based like Mid, hence the -1; MidB("ABCDEF", 2, 3) reads bytes 1 to 3 and
        ' returns "BCD". Nothing is clamped, so a start or size beyond the byte array throws
        ' ArgumentOutOfRangeException.
        Return sjis.GetString(data, iStart - 1, iByteSize)
    End Function

End Module
