' Wraps two data sources for the program. The drsutil module lazily creates one shared late-bound
' COM object in du and uses it to convert 検査オヤ codes and 単位 entries between hex strings, indexes
' and text. ExcelData reads an Excel workbook through OLE DB, and its constructor must run first
' to pick a provider that works. SelectSheet then loads one sheet into dttbl, and the cell, count
' and search methods read only that loaded table. SheetNames opens the connection by itself to
' list sheets.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Data.OleDb
Module drsutil
    '汎用単位を操作する際に使用しているオブジェクト.
    Public du

    '検査オヤIDをNCODEから求める
    Public Function GetKensaOyaIDWithKeisanDate(id3 As String, ncode As Long, d As String) As String
        ' Takes the first four characters, which are the "0x" prefix plus the two-digit
        ' siyou_kubun part; for example "0x01002A" gives "0x01".
        Dim s = GetKensaOyaCodeWithKeisanDate(id3, ncode, d)
        Return Mid(s, 1, 4)
    End Function
    Public Function GetKensaOyaNCODEWithKeisanDate(id3 As String, ncode As Long, d As String) As Long
        Dim s = GetKensaOyaCodeWithKeisanDate(id3, ncode, d)
        ' Everything from character 5 on is the four-digit order_grpid part, given the "0x" prefix
        ' again before Hex2Lng; "0x01002A" yields "0x002A".
        Dim num As String = "0x" + Mid(s, 5)
        Return Hex2Lng(num)
    End Function
    Public Function GetKensaOyaCodeWithKeisanDate(id3 As String, ncode As Long, d As String) As String

        ' Every function here creates the COM object on first use, so no separate setup call is
        ' needed.
        If du Is Nothing Then

            du = CreateObject("DrsUtilCom.DrsUtil")
        End If
        Dim keisanYMD As Long = CT_C(d)
        Dim siyou_kubun As Integer
        Dim buf As String
        Dim orderType As Integer
        Dim order_grpid As Long
        Dim result As Integer

        ' id3 is a hex string, and its value becomes the order type passed to the COM call.
        orderType = CInt(Hex2Lng(id3))

        ' siyou_kubun and order_grpid start at zero and are read after this call, so their values
        ' come back from the COM method through its arguments; result is not checked.
        result = du.SetKensaOyaCodeWithKeisanDate(orderType, ncode, siyou_kubun, order_grpid, keisanYMD)

        Dim l As Integer = 0
        buf = Lng2Hex(siyou_kubun)
        l = Len(buf)
        ' PadLeft only widens, so the parts are a fixed 2 and 4 characters only while the values
        ' fit. The split in the two callers above depends on those widths.
        buf = buf.PadLeft(2, "0"c)
        l = 0
        Dim order_grpid_buf As String = Lng2Hex(order_grpid)
        l = Len(order_grpid_buf)
        order_grpid_buf = order_grpid_buf.PadLeft(4, "0"c)
        '検査オヤの値
        Dim kensa_oya_code As String = "0x" & buf & order_grpid_buf
        Return kensa_oya_code

    End Function
    Public Function DRSGetTanniChar(ku_tanni As String) As String
        Dim ans As String = ""
        Dim cnt
        Dim i As Long
        If du Is Nothing Then

            du = CreateObject("DrsUtilCom.DrsUtil")
        End If
        i = Hex2Lng(ku_tanni)

        cnt = du.DRSGetTanniCount()
        ' Out-of-range indexes, including negative ones, return an empty string without calling
        ' into the COM object.
        If cnt > i And i >= 0 Then
            ans = du.DRSGetTanniChar(i, 20)
        End If
        Return ans


    End Function

    Public Function DRSGetTanniCode(ku_tannimoji As String) As Long
        If du Is Nothing Then

            du = CreateObject("DrsUtilCom.DrsUtil")
        End If
        Dim cnt
        Dim i As Long
        Dim s As String
        cnt = du.DRSGetTanniCount()
        ' Errors from the COM calls inside the loop are ignored, so an index that fails is simply
        ' not matched.
        On Error Resume Next
        For i = 1 To cnt - 1
            s = du.DRSGetTanniChar(i)
            If s = ku_tannimoji Then
                Exit For
            End If
            ' Both sides are converted to full-width before this second comparison, so half-width
            ' and full-width spellings of the same unit match.
            If StrConv(s, VbStrConv.Wide) = StrConv(ku_tannimoji, VbStrConv.Wide) Then
                Exit For
            End If
        Next
        On Error GoTo 0
        ' For exits early on a match; otherwise i ends at cnt, so cnt = 5 leaves i = 5 and -1 is
        ' returned.
        If i = CLng(cnt) Then
            Return -1
        End If
        Return i
    End Function
    Public Function DRSGetKU_TANNI(ku_tannimoji As String) As String
        If du Is Nothing Then

            du = CreateObject("DrsUtilCom.DrsUtil")
        End If
        Dim ans As String
        Dim s As String = ""
        Dim i As Long
        Dim cnt As Integer
        cnt = du.DRSGetTanniCount
        For i = 0 To cnt - 1
            s = du.DRSGetTanniChar(i, 16)
            If s = ku_tannimoji Then
                Exit For
            End If
        Next
        Dim hexLen As Integer

        ' When nothing is found, the shared COM object is released, so the next call to any
        ' function here creates a new one.
        If i = cnt Then
            ans = ""
            du = Nothing
        Else
            hexLen = Len(Lng2Hex(i))
            ' A one-digit hex index gets a leading zero, so the result has at least two digits
            ' after "0x".
            If hexLen = 1 Then
                ans = "0x0" & Lng2Hex(i)
            Else
                ans = "0x" & Lng2Hex(i)
            End If
        End If
        Return ans
    End Function

End Module
''' <summary>
''' Holds one OLE DB connection to a workbook opened with HDR=NO, so the first sheet row is data and
''' columns get the default names F1, F2 and so on. The loaded sheet stays in dttbl until the next
''' SelectSheet.
''' </summary>
Public Class ExcelData
    '接続オブジェクト
    Private dbConnect As New OleDbConnection()
    '器
    Private dataAdap As OleDbDataAdapter
    Private dbcmd As OleDbCommand
    Private dataSet As DataSet
    Private dttbl As DataTable
    Private dataRow As DataRow
    Private bookpath
    Private selectedTableName As String
    ''' <summary>
    ''' Reflects only the last provider tried in the constructor; True means one provider opened the
    ''' file.
    ''' </summary>
    Public IsOleDBConnOpened As Boolean
    Public Sub New(_xlspath As String)
        Dim OleDBconnstrs(2) As String
        'DBコネクション準備
        OleDBconnstrs(0) = "provider=Microsoft.ACE.OLEDB.15.0;Data source=" & _xlspath & ";" &
            "Extended Properties=""Excel 12.0;HDR=NO;IMEX=1;"""

        OleDBconnstrs(1) = "provider=Microsoft.ACE.OLEDB.12.0;Data source=" & _xlspath & ";" &
"Extended Properties=""Excel 12.0;HDR=NO;IMEX=1;"""

        OleDBconnstrs(2) = "provider=Microsoft.jet.OLEDB.4.0;Data source=" & _xlspath & ";" &
"Extended properties=""Excel 8.0;HDR=NO;IMEX=1"""

        Dim str As String = ""

        ' Providers are tried in array order and the first that opens the file wins. The
        ' connection is closed again at once but keeps that connection string for later queries.
        For i = 0 To UBound(OleDBconnstrs)
            ' str is reset on each attempt, so a failure is logged only when all three providers
            ' fail, and then only with the last error.
            str = ""
            'コネクションオブジェクトに接続文字列格納
            dbConnect.ConnectionString = OleDBconnstrs(i)
            PELSANIAMAIN.WriteLog("Oledbconnection 接続文字列:" & dbConnect.ConnectionString)
            'コネクション生成
            Try
                dbConnect.Open()
                PELSANIAMAIN.WriteLog("Oledbconnection 接続成功" & i.ToString & "[" & dbConnect.State.ToString & "]")
                Me.IsOleDBConnOpened = True
                dbConnect.Close()
            Catch ex As Exception
                '接続失敗
                str = "Oledbconnection 接続失敗" & i.ToString & ":" & ex.Message & vbCrLf & ex.StackTrace
                Me.IsOleDBConnOpened = False
                Continue For
            End Try
            Exit For
        Next

        If str <> "" Then
            PELSANIAMAIN.WriteLog(str)
        End If

    End Sub
    Public Function getCurDataTable() As DataTable
        Return dttbl
    End Function
    Public Function SelectSheet(_selected_table_name As String, ByRef elapsedmsec As Long)

        Dim sw As New Stopwatch()
        sw.Start()
        ' Any ']' is stripped from the name and '$' is appended, so the query targets the
        ' worksheet. The adapter's Fill opens and closes the connection itself.
        selectedTableName = _selected_table_name

        'データテーブルへ取得
        Dim str As String
        '＊は全アイテム
        str = "SELECT * FROM [" + Replace(selectedTableName, "]", "") + "$]"
        'SQL文とコネクションオブジェクト設定。
        dbcmd = New OleDbCommand(str, dbConnect)
        '器へ接続
        dataAdap = New OleDbDataAdapter(dbcmd)
        '器の生成
        If dataSet Is Nothing Then
            dataSet = New DataSet()
        Else
            dataSet.Clear()
        End If
        If dttbl Is Nothing Then
            dttbl = New DataTable()

        Else
            dttbl.Clear()
        End If
        ' The table inside dataSet is named after the sheet, and dttbl is then pointed at that
        ' table, replacing the DataTable created above.
        dataAdap.Fill(dataSet, selectedTableName)
        dttbl = dataSet.Tables(selectedTableName)
        sw.Stop()
        ' The elapsed time is handed back through the ByRef argument.
        elapsedmsec = sw.ElapsedMilliseconds
    End Function

    Public Sub cleardata()
        ' Both fields stay Nothing until SelectSheet has run, so this must be called after it.
        dataSet.Clear()
        dttbl.Clear()
    End Sub
    '引数で指定されたインデックスのデータを返す。
    '行や列のインデックスが範囲外の場合、空文字を返す。
    '行インデックス、列インデックスとも1スタート
    Public Function Cells(Row As Integer, Col As Integer) As String
        Dim ans As String = ""
        'シートを開いていないときは空文字を返す
        If selectedTableName = "" Then
            ans = ""
            Return ans
        End If
        If dttbl Is Nothing Then
            ans = ""
            Return ans
        End If
        If Row < 1 Or Row > dttbl.Rows.Count Then
            ans = ""
            Return ans
        End If
        ' Row is 1-based, so Cells(1, 1) reads Rows(0), column 0.
        dataRow = dttbl.Rows(Row - 1)
        If dataRow Is Nothing Then
            ans = ""
            Return ans
        End If
        'DataRow.ItemArrayプロパティは現在の行の全てのカラムを配列で返す。これにより列数も得られる
        If dataRow.ItemArray.Length < Col Then
            ans = ""
            Return ans
        End If
        'アイテムがDBNullを返すケースがありそれは""と等価である
        If Not IsDBNull(dataRow(Col - 1)) Then
            ans = CStr(dataRow(Col - 1))
        Else
            ans = ""
        End If
        Return ans
    End Function

    Public Function Columns() As Integer
        If selectedTableName = "" Then
            Return 0
        End If
        If dttbl Is Nothing Then
            Return 0
        End If
        Return dttbl.Columns.Count

    End Function
    '行数取得
    Public Function Rows() As Integer
        If selectedTableName = "" Then
            Return 0
        End If
        If dttbl Is Nothing Then
            Return 0
        End If
        Return dttbl.Rows.Count

    End Function
    Public Function CountCell(_starow As Integer, _col As Integer, _str As String) As Integer
        Dim find As Boolean = False
        Dim i As Integer
        ' The search runs from _starow to the last row.
        Dim lastRow As Integer = dttbl.Rows.Count
        ' Returns the 1-based row number of the first match in column _col, or 0 when there is
        ' none. _starow and _col are 1-based and must lie inside the table.
        For i = _starow To lastRow
            ' Null cells match only an empty search string. Otherwise they are skipped before
            ' CStr, which would throw on DBNull.
            If IsDBNull(dttbl.Rows(i - 1)(_col - 1)) Then
                If _str = "" Then
                    find = True
                    Exit For
                Else
                    Continue For
                End If
            End If
            If CStr(dttbl.Rows(i - 1)(_col - 1)) = _str Then
                find = True
                Exit For
            End If
        Next
        If find = True Then
            ' Exit For leaves i on the matching row, while a full loop leaves it at lastRow + 1,
            ' which is why find decides the result.
            Return i
        Else
            Return 0
        End If

    End Function

    Public Function CountCellByRegex(_starow As Integer, _col As Integer, _regex As String) As Integer
        Dim find As Boolean = False
        Dim i As Integer
        Dim reg As New System.Text.RegularExpressions.Regex(_regex)
        Dim match As System.Text.RegularExpressions.Match

        For i = _starow To dttbl.Rows.Count
            ' Columns are addressed by the default name "F" plus the number, which HDR=NO
            ' provides. ToString turns DBNull into an empty string before matching.
            match = reg.Match(dttbl.Rows(i - 1)("F" & _col.ToString).ToString())
            If match.Success Then
                find = True
                Exit For
            End If
        Next
        If find = True Then
            Return i
        Else
            Return 0
        End If

    End Function

    Public Function SheetNames() As List(Of String)


        Dim sheetnames1 As New List(Of String)

        Dim schemaTbl As DataTable
        Dim row As DataRow

        Dim tname As String

        'スキーマの取得を行ない、シート名を取得
        Try
            'スキーマの取得、 
            dbConnect.Open()
            ' The restriction array keeps only schema rows whose TABLE_TYPE is "TABLE".
            schemaTbl = dbConnect.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

        Catch ex As Exception
            PELSANIAMAIN.WriteLog(dbConnect.DataSource & "からシート名の一覧を取得することに失敗しました:" & ex.Message & vbCrLf & ex.StackTrace)
            ' On failure an empty list is returned, and Finally still closes the connection.
            Return sheetnames1
        Finally
            dbConnect.Close()
        End Try
        Dim trailchar As String
        For Each row In schemaTbl.Rows
            tname = row("TABLE_NAME").ToString
            trailchar = tname.Substring(tname.Length - 1, 1)
            ' Worksheet names end in '$', or in a quote when the name is quoted, as in 'My
            ' Sheet$'. Both are trimmed so the name can be passed to SelectSheet, and other
            ' entries are skipped.
            If tname.EndsWith("$") Or tname.EndsWith("'") Then
                tname = tname.Trim("'"c)
                tname = tname.TrimEnd("$"c)
                sheetnames1.Add(tname)
            End If


        Next
        ' The list is sorted by name, not by workbook order.
        sheetnames1.Sort()
        Return sheetnames1

    End Function


End Class
