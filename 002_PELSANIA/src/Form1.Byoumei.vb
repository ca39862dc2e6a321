' Manages the drug and treatment (病名) master update agent for Form1: it reads and prunes buffered
' master records, builds field assignment strings for database updates, and parses tagged strings
' and byte-based substrings. It also handles the form's buttons for choosing, downloading and
' searching agent workbooks, and exports each sheet's log to CSV. Record access goes through
' late-bound objects. BSearchUDLogInDB walks the records through Select, MoveTop, getFields and
' MoveNext, and then reports which BY_NCODE the next insert should use. Make_dbSet and
' GetMasterLen handle the same `NAME value` or `NAME "value"` pieces separated by commas.
Option Explicit On

Imports System.IO  'ﾌｧｲﾙ処理
Imports System.Text  'Encoding
Imports System.Text.RegularExpressions 'Regex

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "変数定義"

    '有効期限があるかどうか(True:ある、False:なし）

#End Region

#Region "プロシジャー"
#Region "共通処理ルーチン"
    ''' <summary>
    ''' バッファのmasterデータを取得します
    ''' </summary>
    Private Function BSearchUDLogInDB(ByVal pantbObj As Object, _
                                        ByRef strRetBuf() As String,
                                        ByVal strTargetSheetName As String,
                                       ByRef lInsNcode As Long, _
                                       ByVal nBYNAMEFLDLEN As Integer) As Integer
        'Purpose   :第２項目をキーにバッファに読み込みます。
        'ByVal pantbObj As Object : ｵﾌﾞｼﾞｪｸﾄﾊﾝﾄﾞﾙ
        'Return    :-5)データを読むことが出来ない

        Dim strFld4bf As String = ""
        ' Returns -1 (CInt(True)) when any kept record's BY_NAME path has strTargetSheetName as a
        ' whole "\"-separated segment, 0 when none does or when setup fails, and -5 when any
        ' object call returns -2. It also fills strRetBuf and lInsNcode.
        Dim fDupFlg As Boolean = False
        Dim nByNcode As Long = 1
        Dim rtn As Integer

        Dim strRecord As String

        Dim i, rt1 As Integer
        Dim j, selCount As Long
        Dim strWork As String
        Dim bfitst2sheet As Boolean = False

        'キーをセット
        strWork = "0x00"
        ' Every later Select reads against this key; a nonzero result ends the method with 0
        ' before any record is read.
        rtn = pantbObj.SetKeyValueAndKeyLength(strWork, 1)

        If rt1 = -2 Then GoTo NoLOGDATA

        i = 1

        If rtn <> 0 Then Return CInt(bfitst2sheet)

        ' The first Select passes 1, and later passes pass 2 while isbufferfull reports True; the
        ' loop stops once a pass leaves the buffer not full.
        Do
            selCount = pantbObj.Select(i)
            If selCount = -2 Then GoTo NoLOGDATA

            rt1 = pantbObj.MoveTop
            If rt1 = -2 Then GoTo NoLOGDATA
            If selCount = 0 Then Exit Do
            ' MoveTop must return 1 before the buffer is read; any other value except -2 ends the
            ' method with 0.
            If rt1 <> 1 Then Return CInt(bfitst2sheet)

            For j = 1 To CLng(pantbObj.getrecordnuminbuf)
                strRecord = pantbObj.getFields
                strWork = Trim(GetMasterTagData("getstr", strRecord, "BY_NCODE", 0))
                ' Only records that do not start with "*" and have a BY_NCODE of at least 1 are
                ' examined; all others are just stepped over.
                If Mid(strRecord, 1, 1) <> "*" And CLng(strWork) >= 1 Then
                    Dim strBYNAME As String
                    strBYNAME = Trim(GetMasterTagData("getstr", strRecord, "BY_NAME", 0))
                    Dim pos As Integer = InStr(1, strBYNAME, "2")
                    ' A record whose BY_NAME does not begin with "2" is removed from the database
                    ' instead of being collected.
                    If pos <> 1 Then
                        rt1 = pantbObj.RemoveFromDB
                        If rt1 = -2 Then GoTo NoLOGDATA
                    Else
                        '　検索シート名を含んでいるもっとも深い階層のレコードを選択する
                        Dim fitstSheet As Int32 = 0
                        ' Wrapping both sides in "\" makes the match whole-segment: name "2A\B"
                        ' with target "B" tests "\2A\B\" for "\B\" and matches, while target "A"
                        ' does not.
                        Dim strCmp As String = "\" & strBYNAME & "\"
                        Dim searchStr As String = "\" + strTargetSheetName + "\"
                        fitstSheet = InStr(1, strCmp, searchStr)

                        If fitstSheet > 0 Then
                            bfitst2sheet = True
                        End If

                        ' Kept names are joined with "\" in read order and split into strRetBuf
                        ' after the loop.
                        If strFld4bf = "" Then
                            strFld4bf = strBYNAME
                        Else
                            strFld4bf = strFld4bf & "\" & strBYNAME
                        End If

                        'Comment : 最適一致記録のByNcodeを記録する

                        If fDupFlg = False And CLng(strWork) > 1 Then
                            '　まだピッタリマッチしていない && 検索キーがシート名としてマッチしている && シート名がBY_NAMEFLDに入るギリギリの長さを超えていない
                            If Len(strBYNAME & "\" & strTargetSheetName) <= nBYNAMEFLDLEN Then
                                ' Only the first record with BY_NCODE above 1 whose name plus "\"
                                ' plus the target fits in nBYNAMEFLDLEN sets lInsNcode; fDupFlg
                                ' blocks later ones.
                                lInsNcode = CLng(strWork)
                                fDupFlg = True
                            End If
                        End If
                    End If
                    ' The running maximum also counts records just removed, because this update
                    ' sits outside the keep-or-remove branch.
                    If CLng(strWork) > nByNcode Then
                        nByNcode = CLng(strWork)
                    End If
                End If

                rt1 = pantbObj.MoveNext
                If rt1 = -2 Then GoTo NoLOGDATA

            Next
            ' When the buffer came back full, the next Select is called with 2.
            If pantbObj.isbufferfull() = True Then i = 2
        Loop Until pantbObj.isbufferfull() = False

        If Len(Trim(strFld4bf)) > 0 Then
            ' strRetBuf is left untouched when no name was collected.
            SplitString(strRetBuf, strFld4bf, "\")
        End If

        If Not fDupFlg Then
            ' Without a fitting record the next code is max + 1: codes 1, 3 and 5 with none
            ' fitting give 6.
            lInsNcode = nByNcode + 1
        End If
        ' From here down, every exit reports the sheet match as -1 or 0. The -5 below is reached
        ' only by GoTo.
        Return CInt(bfitst2sheet)
NoLOGDATA:
        Return -5
    End Function
    '------------------------------------------------------------------
    Private Function BShokika(ByVal Inf As BModule5.BFields) As Object
        'Purpose   :項目の初期化
        Inf.Record = ""      'レコード
        ' Inf is passed ByVal, so whether the caller sees these resets depends on whether
        ' BModule5.BFields is a reference type; the function itself always returns Nothing.
        Inf.Opt = 0

        Inf.BY_ID = ""         '商品ID
        Inf.BY_NCODE = 0
        Inf.BY_NAME = ""          '商品名
        Inf.BY_YOMI = ""          '商品読み仮名
        Inf.BY_CODE = ""    '薬事承認番号

        Inf.BY_ID1 = ""           '商品ID
        Inf.BY_ID2 = ""           '商品ID
        Inf.BY_NCODE1 = 0
        Inf.BY_NCODE2 = 0

        Inf.BY_ID3 = ""           '商品ID
        Inf.BY_ID4 = ""           '商品ID
        Inf.BY_NCODE3 = 0
        Inf.BY_NCODE4 = 0

        Inf.BY_LOGIC = 0  '論理ｵｰﾌﾟﾝﾌﾗｸﾞ
        Inf.BY_FLAG = ""          '商品フラグ
        Inf.BY_ICD = ""        '病院内用コード
        Inf.BY_KANRINO = ""     'コード22
        Inf.BY_GROUP = ""         'グループキー
        Inf.BY_DENCD = ""          '伝票区分
        Inf.BY_SHU = ""          'セット区分
        Inf.BY_KUBUN = "" '区分名
        Inf.BY_EDIT = ""     '表示処理（必須なし）
        Inf.BY_ZTYPE = ""     '登録区分

        Inf.BY_LEVEL = 0        'レベル

        Inf.IKOU_BY_NCODE = 0

        Return Nothing
    End Function

    '------------------------------------------------------------------
    Private Function Make_dbSet(ByVal Inf As BModule5.BFields, _
                                ByVal APP_or_UPD_or_DEL As Integer, _
                                 ByVal BFieldFlag() As Boolean, _
                                 ByVal BFieldPlc() As Integer, _
                                ByVal cur_I As Integer) _
    As String

        ' Builds comma-separated `NAME value` pairs for each set BFieldFlag index; text fields get
        ' double quotes. For example, flags 3 and 7 give `BY_NAME "X",BY_LOGIC 1`. With no flag
        ' set, it returns an empty string.
        Dim rtn As String = ""
        '名称が無いときは処理しない
        If BFieldFlag(3) Then
            rtn = rtn & "BY_NAME " & Chr(34) & Inf.BY_NAME & Chr(34) & ","
        End If
        'フリカナがなければ何もしない
        If BFieldFlag(4) Then
            rtn = rtn & "BY_YOMI " & Chr(34) & Inf.BY_YOMI & Chr(34) & ","
        End If
        'セット指定アリでもナシでも更新（０に戻るのだろう）
        If BFieldFlag(5) Then
            rtn = rtn & "BY_SHU " & Inf.BY_SHU & ","
        End If
        '変更があればIDの値を渡す
        If APP_or_UPD_or_DEL = 1 Then
            ' BY_ID and BY_NCODE are emitted only in mode 1, and only when the sheet cell at row
            ' cur_I and column BFieldPlc(n) is not blank.
            If BFieldFlag(1) Then
                'IDがNullだとエラーになる処理に対処する
                If Trim(UPDAGENTBYMAS.Cells(cur_I, BFieldPlc(1))) <> "" Then
                    rtn = rtn & "BY_ID " & Inf.BY_ID & ","
                End If
            End If
        End If
        '薬事承認番号
        If BFieldFlag(6) Then
            rtn = rtn & "BY_CODE " & Inf.BY_CODE & ","
        End If
        '論理ｵｰﾌﾟﾝﾌﾗｸﾞ
        If BFieldFlag(7) Then
            rtn = rtn & "BY_LOGIC " & Inf.BY_LOGIC & ","
        End If
        '変更があればNCODEの値を渡す
        If APP_or_UPD_or_DEL = 1 Then
            If BFieldFlag(2) Then
                'NCODEがNullだとエラーになる処理に対処する
                If Trim(UPDAGENTBYMAS.Cells(cur_I, BFieldPlc(2))) <> "" Then
                    rtn = rtn & "BY_NCODE " & Inf.BY_NCODE & ","
                End If
            End If
        End If
        '商品ID1
        If BFieldFlag(8) Then
            rtn = rtn & "BY_ID1 " & Inf.BY_ID1 & ","
        End If
        '商品ncode1
        If BFieldFlag(9) Then
            rtn = rtn & "BY_NCODE1 " & Inf.BY_NCODE1 & ","
        End If
        '商品ID2
        If BFieldFlag(10) Then
            rtn = rtn & "BY_ID2 " & Inf.BY_ID2 & ","
        End If
        '商品ncode2
        If BFieldFlag(11) Then
            rtn = rtn & "BY_NCODE2 " & Inf.BY_NCODE2 & ","
        End If
        '商品ID3
        If BFieldFlag(12) Then
            rtn = rtn & "BY_ID3 " & Inf.BY_ID3 & ","
        End If
        '商品ncode3
        If BFieldFlag(13) Then
            rtn = rtn & "BY_NCODE3 " & Inf.BY_NCODE3 & ","
        End If
        '商品ID4
        If BFieldFlag(14) Then
            rtn = rtn & "BY_ID4 " & Inf.BY_ID4 & ","
        End If
        '商品ncode4
        If BFieldFlag(15) Then
            rtn = rtn & "BY_NCODE4 " & Inf.BY_NCODE4 & ","
        End If
        '病院内用コード
        If BFieldFlag(16) Then
            rtn = rtn & "BY_ICD " & Chr(34) & Inf.BY_ICD & Chr(34) & ","
        End If
        '伝票区分
        If BFieldFlag(17) Then
            rtn = rtn & "BY_DENCD " & Chr(34) & Inf.BY_DENCD & Chr(34) & ","
        End If
        '管理番号
        If BFieldFlag(18) Then
            rtn = rtn & "BY_KANRINO " & Chr(34) & Inf.BY_KANRINO & Chr(34) & ","
        End If
        'グループキー
        If BFieldFlag(19) Then
            rtn = rtn & "BY_GROUP " & Chr(34) & Inf.BY_GROUP & Chr(34) & ","
        End If
        '商品フラグ
        If BFieldFlag(20) Then
            rtn = rtn & "BY_FLAG " & Inf.BY_FLAG & ","
        End If
        '区分名
        If BFieldFlag(23) Then
            rtn = rtn & "BY_KUBUN " & Chr(34) & Inf.BY_KUBUN & Chr(34) & ","
        End If
        '表示処理
        If BFieldFlag(24) Then
            rtn = rtn & "BY_EDIT " & Inf.BY_EDIT & ","
        End If
        '登録区分
        If BFieldFlag(27) Then
            rtn = rtn & "BY_ZTYPE " & Inf.BY_ZTYPE & ","
        End If
        'レベル
        If BFieldFlag(25) Then
            rtn = rtn & "BY_LEVEL " & Inf.BY_LEVEL & ","
        End If
        ' BY_KIGEN is written once when fExistKigen is set and any of flags 39, 40 or 41 is set.
        If fExistKigen = True Then
            '有効期限が存在する場合、以下の処理をする
            ' BY_KIGEN がある場合（整合性がないとこの処理はあり得ない）
            ' BY_KIGEN_YMD1/2/3 の３項目は存在しない項目としてチェックされる）
            If BFieldFlag(39) Then
                rtn = rtn & "BY_KIGEN " & Inf.BY_KIGEN & ","
            Else
                If BFieldFlag(40) Or BFieldFlag(41) Then
                    rtn = rtn & "BY_KIGEN " & Inf.BY_KIGEN & ","
                End If
            End If
        End If


        If rtn <> "" Then
            ' Drops the trailing comma left by the last pair.
            rtn = Strings.Left(rtn, Len(rtn) - 1)
        End If

        Return rtn
    End Function
#End Region
    '------------------------------------------------------------------
    Public Function Bmain_no(ByVal sheet_name As String) As Long
        'Purpose   :シート名の最初の８桁から主キーを取得する。
        'Imput     :sheet_name   シート名
        'Return    :主キー
        Bmain_no = CLng(Val(Strings.Left(Trim(sheet_name), 8)))
    End Function
    '------------------------------------------------------------------
    Private Function make_index(ByVal OLMASindex() As String, _
                                 ByRef index_str As String, _
                                    ByRef AI_str As String) As Object
        ' Takes OLMASindex entries 1, 2, 3, 5 and 8, keeps the text before the first "." of each,
        ' and joins them with commas into index_str. AI_str gets entry 1's part, so "BY_ID.NDX"
        ' gives "BY_ID".
        Dim index_No As Integer
        Dim idx_w As String = ""
        Dim para_w As String = ""
        Dim pcur As Integer
        For index_No = 1 To 8
            If index_No = 1 Or index_No = 2 Or _
               index_No = 3 Or index_No = 5 Or _
               index_No = 8 Then
                idx_w = Trim(OLMASindex(index_No))
                pcur = InStr(idx_w, ".")
                ' Each used entry must contain ".", because pcur 0 makes Left get a length of -1,
                ' which throws.
                para_w = para_w & Strings.Left(idx_w, pcur - 1) & ","
                If index_No = 1 Then
                    AI_str = Strings.Left(idx_w, pcur - 1)
                End If
            End If
        Next
        ' Drops the final comma; five entries are always appended, so para_w is never empty here.
        index_str = Strings.Left(para_w, Len(para_w) - 1)

        make_index = Nothing

    End Function
    '------------------------------------------------------------------
    Public Function read_CurRecord(ByVal From_str As String, _
                                   ByVal Field_Name As String) _
    As String

        ' Splits on commas and reads the value from each piece that contains Field_Name, removing
        ' surrounding spaces and double quotes.
        Dim tagList() As String
        Dim Field_Value As String
        Dim tbDate As String
        Dim pos As Integer

        tagList = From_str.Split(","c)

        For Each tagItem As String In tagList

            ' This is a substring test, so "BY_ID" also matches "BY_ID1"; a later match overwrites
            ' an earlier one.
            If InStr(tagItem, Field_Name) > 0 Then
                ' The value is read from Len(Field_Name) + 6 characters into the piece.
                pos = Len(Field_Name) + 6
                Field_Value = Mid(tagItem, pos, Len(tagItem) - 2)
                Field_Value = Trim(Field_Value)
                Field_Value = Field_Value.Trim(""""c)
                Field_Value = Trim(Field_Value)
            End If

        Next
        ' If no piece matches, Field_Value was never assigned and Nothing is returned.
        tbDate = Field_Value
        Return tbDate
    End Function
    '------------------------------------------------------------------
    Public Function chkFldInDB(ByVal dbfname As String, _
                               ByVal fldname As String, _
                                 ByVal ndxname As String) _
    As Boolean

        Dim pantbObj As Object
        Dim tbOpen As Object
        Dim tbFull As String
        Dim tbCount As Integer


        ' The control is created by its COM ProgID, opened only long enough to read the field
        ' list, then closed and released.
        pantbObj = CreateObject("pantb32.CPantbCtrl")
        tbOpen = pantbObj.OpenDB(dbfname, ndxname)

        tbFull = pantbObj.getfieldinfo()
        tbOpen = pantbObj.CloseDB
        pantbObj = Nothing

        ' Substring test on the field list, so a name that is a prefix of a longer field name is
        ' also reported as present.
        tbCount = InStr(1, tbFull, fldname)
        If tbCount > 0 Then
            chkFldInDB = True
        Else
            chkFldInDB = False
        End If


    End Function
    '------------------------------------------------------------------
    Public Function MidMbcs(ByVal str As String, ByVal Start As Long, _
                                            Optional ByVal length As Long = 0) As String
        'Purpose   :バイト単位で切り出し
        'Imput     :str    判定対象ストリング
        '          :start  切り出し開始位置
        '          :length 切り出し文字数　省略可
        'Outstr :   切り出し文字列

        Dim outstr As String


        ' A length of 0 means "to the end", measured by LenMbcs.
        If length = 0 Then length = LenMbcs(str)

        ' Converts with StrConv, cuts by byte with MidB and BModule5.LeftB, then converts back to
        ' a String.
        outstr = StrConv(BModule5.LeftB(MidB(StrConv(str, CType(128, VbStrConv)), CInt(Start)), CInt(length)), CType(64, VbStrConv))

        Return outstr
    End Function
    '------------------------------------------------------------------
    Public Function LeftMbcs(ByVal str As String, _
                                     ByVal length As Long) As String
        'Purpose   :バイト単位で切り出し
        'Imput     :str    判定対象ストリング
        '          :length 切り出し文字数
        'Outstr :   切り出し文字列
        Dim outstr As String
        ' Same conversion as MidMbcs, but taking the leading bytes only.
        outstr = StrConv(BModule5.LeftB(StrConv(str, CType(128, VbStrConv)), CInt(length)), CType(64, VbStrConv))
        Return outstr
    End Function
    '------------------------------------------------------------------
    Public Function GetMasterLen(ByVal tagstr As String, ByVal SrcTag As String) As String
        'Purpose   :与えられたタグ（例：<err>）に指定されたデータの内容を取得します。
        'Imput     :tagstr    判定対象ストリング
        '          :SrcTag    タグ
        '          :GetMasterLen   データの文字（長）

        Dim spos As Integer
        ' Returns the value after SrcTag. The search for the separating space starts two
        ' characters past the tag, so the character right after it is skipped. "BY_LOGIC  1,BY_X"
        ' gives "1", and the search lands on the second space at 10.
        Dim spos2 As Integer
        Dim dToFrom As String

        spos = InStr(tagstr, SrcTag)
        If spos <> 0 Then
            '２スペース以降を抽出します。
            spos = InStr(spos + Len(SrcTag) + 1, tagstr, " ")
            ' Unquoted value: runs to the next comma, or to the end of the string when no comma
            ' follows.
            If Mid(tagstr, spos + 1, 1) <> Chr(34) Then
                spos2 = InStr(spos + 1, tagstr, ",")
                If spos2 = 0 Then
                    dToFrom = Strings.Right(tagstr, Len(tagstr) - spos)
                Else
                    dToFrom = Mid(tagstr, spos + 1, spos2 - spos - 1)
                End If
            Else
                ' Quoted value: a pair of doubled quotes is skipped as an escaped quote. `BY_NAME
                ' "a""b",` first finds the quote at 12, sees `""`, jumps to 15, and returns `a""b`
                ' with the doubled quotes kept.
                spos2 = InStr(spos + 2, tagstr, Chr(34))
                If spos2 = 0 Then
                    spos2 = InStr(spos + 2, tagstr, ",") - 1
                End If
                If spos2 = 0 Then
                    dToFrom = Mid(tagstr, spos + 2)
                Else
                    GoTo SPACE_CHK
LOOPA:
                    spos2 = InStr(spos2 + 2, tagstr, Chr(34))
SPACE_CHK:
                    If Mid(tagstr, spos2, 2) = Chr(34) & Chr(34) Then
                        GoTo LOOPA
                    End If
                    dToFrom = Mid(tagstr, spos + 2, spos2 - spos - 2)
                End If
            End If
        End If

        ' When SrcTag is not found, dToFrom was never assigned and Nothing is returned.
        Return dToFrom '戻り値

    End Function
    '------------------------------------------------------------------
    Public Function CalcMOD(ByVal d As Double, ByVal m As Double) As Long

        ' Computes d modulo m by stepping multiples of m. For d = 10 and m = 3, the loop stops at
        ' 12, steps back to 9, and returns 1. d = 9 returns 0, and d = 2 returns 2.
        Dim dd As Double
        Dim n As Double

        ' m must be positive when d is positive, otherwise n * m never reaches d and the loop
        ' never ends.
        Do
            n += 1
            dd = n * m
        Loop Until d <= dd

        If d = dd Then
            CalcMOD = 0
        Else
            dd = (n - 1) * m
            ' CLng rounds a fractional remainder to the nearest whole number.
            CalcMOD = CLng(d - dd)
        End If

    End Function

#End Region

#Region "イベント処理"
    '------------------------------------------------------------------
    Private Sub Label1_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.BindingContextChanged

    End Sub
    '------------------------------------------------------------------
    Private Sub BybtnFileSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BybtnFileSelect.Click
        ' The dialog accepts only existing .xls files; choosing one records it as the BY workbook
        ' and refreshes the form with whichES False.
        Dim ofd As New OpenFileDialog()
        ofd.Filter = "xlsファイル(*.xls)|*.xls"
        ofd.FilterIndex = 2
        ofd.Title = "エージェントのファイルを選択してください"
        ofd.RestoreDirectory = True
        ofd.CheckFileExists = True
        ofd.CheckPathExists = True
        If ofd.ShowDialog() = DialogResult.OK Then
            PELSANIAMAIN.ByExcelName = ofd.FileName
            PELSANIAMAIN.whichES = False
            UpdateForm1(PELSANIAMAIN.ByExcelName, PELSANIAMAIN.whichES)
        End If
    End Sub
    '------------------------------------------------------------------
    Private Sub BlbSheetName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlbSheetName.SelectedIndexChanged
        ' SelectedIndex is -1 when the list selection is cleared, so no sheet is opened then.
        If BlbSheetName.SelectedIndex <> -1 Then
            OpenExcelSheet(BDataGridViewExcel, PELSANIAMAIN.ByExcelName, BlbSheetName.SelectedItem.ToString())
        End If
    End Sub
    '------------------------------------------------------------------
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The enabled states of Button1 and Button3 are saved before the background run, and
        ' execmode "BY" is set before the worker starts.
        IsSkipSheetBy.Enabled = False
        bButton1Org = Button1.Enabled
        bButton3Org = Button3.Enabled
        bgWorker.WorkerReportsProgress = True
        execmode = "BY"
        ' RunWorkerAsync is called only when the workbook exists; it throws if the worker is
        ' already busy.
        If File.Exists(PELSANIAMAIN.ByExcelName) Then
            bgWorker.RunWorkerAsync()
        Else
            MsgBox(PELSANIAMAIN.ByExcelName & "が存在しません。最新版をダウンロードする」または「ファイル選択」ボタンから実行する薬処置マスタ更新エージェントを選択してください。", MsgBoxStyle.OkOnly)
            ' When the file is missing, the worker is never started, so Button3 and the skip-sheet
            ' box are enabled again here.
            Button3.Enabled = True
            IsSkipSheetBy.Enabled = True
        End If
    End Sub
    '------------------------------------------------------------------
    Private Sub DataGridViewExcel_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridViewExcel.CellClick
        ' Shows only the first selected cell's value; DoEvents lets the status bar repaint at
        ' once.
        For Each cell As DataGridViewCell In DataGridViewExcel.SelectedCells
            ToolStripStatusLabel1.Text = Convert.ToString(cell.Value)
            Application.DoEvents()
            Exit Sub
        Next
    End Sub
    '------------------------------------------------------------------
    Private Sub BDataGridViewExcel_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles BDataGridViewExcel.CellClick
        ' Same as the other grid: the first selected cell's value goes to the status bar.
        For Each cell As DataGridViewCell In BDataGridViewExcel.SelectedCells
            ToolStripStatusLabel1.Text = Convert.ToString(cell.Value)
            Application.DoEvents()
            Exit Sub
        Next
    End Sub
    '------------------------------------------------------------------
    Private Sub UpdateExcelFileButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateExcelFileButton.Click
        Dim progressForm As DownloadProgressForm
        ' The default button is Cancel, so pressing Enter does not start a download.
        Dim result As DialogResult = MessageBox.Show("最新のマスタ更新エージェントのダウンロードを開始します。よろしいですか？", "確認", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button2)
        If result <> DialogResult.OK Then
            Exit Sub
        End If
        ' The remote paths and details are put into these controls before the modal progress form
        ' opens.
        UpdateMasXMLFileDAComboBox.Text = RemoteXMLPath
        UpdateKuMasterDAComboBox.Text = RemoteExcelFileDetails.KuExcelFilePath
        UpdateByMasterDAComboBox.Text = RemoteExcelFileDetails.ByExcelFilePath
        UpdateKuMasterDADetailTextBox.Text = RemoteExcelFileDetails.KuDetail
        UpdateByMasterDADetailTextBox.Text = RemoteExcelFileDetails.ByDetail
        progressForm = New DownloadProgressForm()
        progressForm.ShowDialog(Me)
        ' Once the progress form closes, both agent names are re-read from the patch list and both
        ' views refreshed; False marks the BY workbook and True the KU workbook.
        PELSANIAMAIN.setExcelNameFromRunmaspatchList("BYMAS")
        PELSANIAMAIN.setExcelNameFromRunmaspatchList("KUMAS")
        UpdateForm1(PELSANIAMAIN.ByExcelName, False)
        UpdateForm1(PELSANIAMAIN.KuExcelName, True)
        progressForm.Dispose()
        ' The notice label and both download buttons follow NeedUpdateExcelFile's result.
        If NeedUpdateExcelFile() Then
            NotifyUpdateLabel.Text = "最新の薬処置（病名）マスタ更新エージェントが存在します"
            UpdateExcelFileButton.Enabled = True
            PrintDownloadDetailButton.Enabled = True
        Else
            NotifyUpdateLabel.Text = "マスタ更新エージェントは最新です。"
            UpdateExcelFileButton.Enabled = False
            PrintDownloadDetailButton.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' The file name at the end of a path or address: "http://h/a/b.xls" gives "b.xls".
    ''' </summary>
    Public Function GetFileNameFromPath(ByVal path As String) As String
        ' With no "/" or "\", LastIndexOfAny gives -1, so the whole string is returned.
        Return path.Substring(path.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
    End Function
    ''' <summary>
    ''' The folder part of a path, separator kept: "C:\torvilio\WIN3\a.xml" gives "C:\torvilio\WIN3\".
    ''' </summary>
    Public Function GetFilePath(ByVal path As String) As String
        ' With no separator the result is an empty string.
        Return path.Substring(0, path.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
    End Function
    '------------------------------------------------------------------
    Private Sub KuSearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KuSearchButton.Click
        ' Opens a modeless search form owned by this form, set up for "KUMAS".
        Dim frm As New SearchForm()
        frm.init("KUMAS")
        frm.Show(Me)
    End Sub
    '------------------------------------------------------------------
    Private Sub BySearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BySearchButton.Click
        ' Opens a modeless search form owned by this form, set up for "BYMAS".
        Dim frm As New SearchForm()
        frm.init("BYMAS")
        frm.Show(Me)
    End Sub
    '------------------------------------------------------------------
    Private Sub PrintDownloadDetailButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintDownloadDetailButton.Click
        Dim fileCount As Long
        Dim msg As String = ""
        fileCount = 0
        ' Lists the detail of each agent that needs updating and counts them, so the message may
        ' report 0 files.
        If NeedUpdateByExcelFile() Then
            msg = msg & RemoteExcelFileDetails.ByDetail & Environment.NewLine
            fileCount = fileCount + 1
        End If
        If NeedUpdateKuExcelFile() Then
            msg = msg & RemoteExcelFileDetails.KuDetail & Environment.NewLine
            fileCount = fileCount + 1
        End If
        msg = msg & "以上、" & fileCount.ToString() & "ファイルのダウンロードが可能です。" & Environment.NewLine
        MessageBox.Show(msg, "ダウンロード内容説明")
    End Sub
    '------------------------------------------------------------------
    Private Sub KuPrintContentsLogList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KuPrintContentsLogList.Click
        ' Kept disabled during the export, because PrintContentsLogList calls DoEvents and a
        ' second click could start a second run.
        KuPrintContentsLogList.Enabled = False
        PrintContentsLogList("KuContentsLogList.csv", PELSANIAMAIN.KuExcelName, lbSheetName)
        KuPrintContentsLogList.Enabled = True
    End Sub
    '------------------------------------------------------------------
    Private Sub ByPrintContentsLogList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ByPrintContentsLogList.Click
        ' Disabled for the same reason as the KU export button.
        ByPrintContentsLogList.Enabled = False
        PrintContentsLogList("ByContentsLogList.csv", PELSANIAMAIN.ByExcelName, BlbSheetName)
        ByPrintContentsLogList.Enabled = True
    End Sub
#End Region

#Region "ログ一覧出力"
    '------------------------------------------------------------------
    Private Function ExtractElement(ByVal TagString As String, ByVal RawString As String) As String
        'Purpose   :タグで囲まれた要素の内容を取得します。
        Dim result As String
        Dim mt As Match
        Dim rx As Regex
        ' The pattern is greedy, so with two elements on one line the match runs from the first
        ' opening tag to the last closing tag. "<A>x</A>" gives "x". TagString is inserted into
        ' the pattern as is.
        rx = New Regex("(?<=\<" & TagString & "\>).*(?=\<\/" & TagString & "\>)")
        mt = rx.Match(RawString)
        If mt.Success Then
            result = mt.Value
        Else
            result = ""
        End If
        Return result
    End Function
    '------------------------------------------------------------------
    Private Sub PrintContentsLogList(ByVal WriteCSVName As String, ByVal ExcelPath As String, ByVal ListBox As System.Windows.Forms.ListBox)
        'Purpose   :各シートの作成日時とログをCSVに出力します。
        Dim excel As ExcelData
        Dim sheetIndex As Long
        ' The CSV is written in Shift_JIS and overwrites any existing file of the same name.
        Dim enc As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim lastIndex As Long
        Dim orgText As String
        Dim writer As StreamWriter
        ' If the file cannot be opened, for example while it is open elsewhere, the user is told
        ' and nothing is exported.
        Try
            writer = New StreamWriter(WriteCSVName, False, enc)
        Catch ex As Exception
            MessageBox.Show(WriteCSVName & "を開けませんでした。すでに" & WriteCSVName & "を開いている場合、閉じてからもう一度試してください。")
            Exit Sub
        End Try
        ' The window title is saved so it can show progress and then be restored.
        orgText = Text
        Try
        excel = New ExcelData(ExcelPath)
        lastIndex = excel.SheetNames().Count - 1
        writer.Write("""シート名"",""作成日時"",""ログ""" & Environment.NewLine)
        ' Sheets are counted from the workbook but named from the list box, from item 1 to count -
        ' 1, so item 0 is not exported.
        For k As Integer = 1 To CInt(lastIndex)
            Dim dateRow As Integer
            Dim dateStr, dateTag As String
            Dim logRow As Integer
            Dim logStr, logTag, sheetName As String
            Dim logCell, dateCell As Object

            Application.DoEvents()
            Me.Text = orgText & "　CSV作成中・・・　" & k.ToString() & "/" & lastIndex.ToString()
            sheetName = CStr(ListBox.Items(k))
            excel.SelectSheet(sheetName, sheetIndex)
            logStr = ""
            logTag = "CONTENTS_LOG"
            ' A nonzero result from CountCellByRegex is used as the row in column 1 to read the
            ' log cell from; for 0, the log is left empty.
            logRow = excel.CountCellByRegex(1, 1, "\<" & logTag & "\>.*\<\/" & logTag & "\>")
            If logRow <> 0 Then
                logCell = excel.Cells(logRow, 1)
                logStr = ExtractElement(logTag, CStr(logCell))
            End If
            dateStr = ""
            dateTag = "CONTENTS_DATE"
            dateRow = excel.CountCellByRegex(1, 1, "\<" & dateTag & "\>.*\<\/" & dateTag & "\>")
            If dateRow <> 0 Then
                dateCell = excel.Cells(dateRow, 1)
                dateStr = ExtractElement(dateTag, CStr(dateCell))
            End If
            ' Each row holds three quoted fields: sheet name, creation date and log.
            writer.Write("""" & sheetName & """,""" & dateStr & """,""" & logStr & """" & Environment.NewLine)
        Next
        Finally
        ' The writer is closed even when reading the workbook throws; in that case the CSV is not
        ' opened and the title keeps its progress text.
        writer.Close()
        End Try
        ' Starts Excel with the CSV's name, which is relative to the current directory, the same
        ' place it was written.
        Process.Start("excel", WriteCSVName)
        Text = orgText
    End Sub
#End Region

End Class
