''' <summary>
''' Searches every listed sheet of an Excel workbook for the text in SearchInputBox, then moves the
''' owner form to a double-clicked hit. init must set SearchType ("KUMAS" or "BYMAS") before the
''' form loads. SearchType picks the window title, the workbook (KuExcelName or ByExcelName), and
''' which list box, grid and tab of the owner Form1 to use. Each button click runs Search, which
''' reads each sheet through GetSheet, collects matching cells into a clone of PrototypeTable via
''' SearchDataTable, and orders them with GetSortedDataTable. Owner must be a Form1, or every
''' DirectCast throws.
''' </summary>
Public Class SearchForm
    ''' <summary>
    ''' Holds the result schema only; SearchForm_Load adds its columns and Search clones it, so each
    ''' search starts empty with identical columns.
    ''' </summary>
    Dim PrototypeTable As New DataTable
    Dim SearchType As String
    Dim init_flag As Boolean = False

    Public Sub init(ByVal Type As String)
        SearchType = Type
        init_flag = True
    End Sub

    Private Sub SearchForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If SearchType = "KUMAS" Then
            Me.Text = "薬処置マスタ検索ボックス"
        ElseIf SearchType = "BYMAS" Then
            Me.Text = "病名マスタ検索ボックス"
        End If
        SearchResultView.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        SearchResultView.ReadOnly = True
        SearchResultView.AllowUserToAddRows = False
        SearchResultView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        PrototypeTable.Columns.Add("SheetName", Type.GetType("System.String"))
        PrototypeTable.Columns.Add("TransactionType1", Type.GetType("System.String"))
        PrototypeTable.Columns.Add("TransactionType2", Type.GetType("System.String"))
        PrototypeTable.Columns.Add("MasterName", Type.GetType("System.String"))
        PrototypeTable.Columns.Add("Value", Type.GetType("System.String"))
        ' RowNumber and ColumnNumber are Int64 so the sort in Search orders them numerically,
        ' putting 9 before 10 rather than after it as text would.
        PrototypeTable.Columns.Add("RowNumber", Type.GetType("System.Int64"))
        PrototypeTable.Columns.Add("ColumnNumber", Type.GetType("System.Int64"))
    End Sub

    Private Sub PertialMatchSearchButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PertialMatchSearchButton.Click
        ' Search calls Application.DoEvents, so the buttons are disabled to keep a second click
        ' from starting another search mid-run.
        PertialMatchSearchButton.Enabled = False
        ExactMatchSearchButton.Enabled = False

        If SearchType = "KUMAS" Then
            SearchResultView.DataSource = Search("Pertial", KuExcelName, DirectCast(Owner, Form1).lbSheetName)
        ElseIf SearchType = "BYMAS" Then
            SearchResultView.DataSource = Search("Pertial", ByExcelName, DirectCast(Owner, Form1).BlbSheetName)
        End If

        ' The position columns stay in the table because the double-click handler reads RowNumber
        ' from the grid row.
        SearchResultView.Columns.Item("RowNumber").Visible = False
        SearchResultView.Columns.Item("ColumnNumber").Visible = False

        PertialMatchSearchButton.Enabled = True
        ExactMatchSearchButton.Enabled = True
    End Sub

    Private Sub ExactMatchSearchButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExactMatchSearchButton.Click
        PertialMatchSearchButton.Enabled = False
        ExactMatchSearchButton.Enabled = False

        If SearchType = "KUMAS" Then
            SearchResultView.DataSource = Search("Exact", KuExcelName, DirectCast(Owner, Form1).lbSheetName)
        ElseIf SearchType = "BYMAS" Then
            SearchResultView.DataSource = Search("Exact", ByExcelName, DirectCast(Owner, Form1).BlbSheetName)
        End If

        SearchResultView.Columns.Item("RowNumber").Visible = False
        SearchResultView.Columns.Item("ColumnNumber").Visible = False

        PertialMatchSearchButton.Enabled = True
        ExactMatchSearchButton.Enabled = True
    End Sub

    Private Function GetSheet(ByVal Connection As OleDb.OleDbConnection, ByVal ExcelSheetName As String) As DataSet
        Dim SheetData As New DataSet
        Dim cmd As New OleDb.OleDbCommand
        Dim da As New OleDb.OleDbDataAdapter

        cmd.Connection = Connection
        ' OleDb addresses an Excel worksheet as [Name$].
        cmd.CommandText = "select * from [" + ExcelSheetName + "$]"
        da.SelectCommand = cmd
        da.Fill(SheetData)

        Return SheetData
    End Function

    Private Function Search(ByVal Exact_or_Pertial As String, ByVal ExcelName As String, ByVal SearchListBox As ListBox) As DataTable
        Dim ExcelSheet As DataSet
        Dim dt As New DataTable
        Dim ExcelPath As String = IO.Path.Combine(Application.StartupPath, ExcelName)

        Application.DoEvents()

        ' Clone copies columns but no rows.
        dt = PrototypeTable.Clone

        Using cn As New OleDb.OleDbConnection()
            Dim initial_title As String = Text
            Try
                ' HDR=NO makes the provider name columns F1, F2, … and treat the first sheet row
                ' as data; IMEX=1 reads mixed-type columns as text.
                cn.ConnectionString = "provider=Microsoft.jet.OLEDB.4.0;Data source=" + ExcelPath + ";Extended properties=""Excel 8.0;HDR=NO;IMEX=1"""
                ' Item 0 of the list box is never searched; with 4 items, sheets 1–3 are read and
                ' the title shows 1/3 through 3/3.
                For SheetCount As Long = 1 To SearchListBox.Items.Count - 1
                    Text = initial_title + "　検索中・・・　" + SheetCount.ToString + "/" + (SearchListBox.Items.Count - 1).ToString
                    Dim SearchSheetName As String = CStr(SearchListBox.Items.Item(SheetCount))
                    ExcelSheet = GetSheet(cn, SearchSheetName)
                    SearchDataTable(dt, ExcelSheet.Tables(0), Exact_or_Pertial, SearchSheetName)
                Next
            Catch ex As Exception
                ' Any failure in the Jet pass, such as a missing provider, reruns every sheet with
                ' ACE. Rows already added to dt by the Jet pass are cleared first.
                Try
                    dt.Clear()
                    cn.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0;Data source=" + ExcelPath + ";Extended Properties=""Excel 12.0;HDR=NO;IMEX=1;"""

                    For SheetCount As Long = 1 To SearchListBox.Items.Count - 1
                        Text = initial_title + "　検索中・・・　" + SheetCount.ToString + "/" + (SearchListBox.Items.Count - 1).ToString
                        Dim SearchSheetName As String = CStr(SearchListBox.Items.Item(SheetCount))
                        ExcelSheet = GetSheet(cn, SearchSheetName)
                        SearchDataTable(dt, ExcelSheet.Tables(0), Exact_or_Pertial, SearchSheetName)
                    Next
                Catch ex2 As Exception
                    ' After a second failure, Search still returns whatever rows dt holds at that
                    ' point, sorted.
                    WriteLog("検索に失敗しました:" + ex2.Message + ControlChars.NewLine + ex2.StackTrace)
                    MessageBox.Show("検索に失敗しました:" + ex2.Message)
                End Try
            End Try
            ' Restores the title after either pass, including after an error.
            Text = initial_title
        End Using

        Dim ReturnTable As New DataTable
        ' Orders hits by sheet name, then by row and column within it, e.g. (A,2,5), (A,10,1),
        ' (B,0,3).
        ReturnTable = GetSortedDataTable(dt, "SheetName ASC, RowNumber ASC, ColumnNumber ASC")

        Search = ReturnTable
    End Function

    Private Function GetSortedDataTable(ByVal Source As DataTable, ByVal SortSQLString As String)
        ' Select with no filter returns every row in sort order; ImportRow copies each one into an
        ' empty clone of the schema.
        Dim drArray As DataRow() = DirectCast(Source.Select(Nothing, SortSQLString).Clone, DataRow())
        Dim SortedTable As New DataTable
        SortedTable = Source.Clone

        For Each dr As DataRow In drArray
            SortedTable.ImportRow(dr)
        Next

        GetSortedDataTable = SortedTable
    End Function

    '現在のシートに対して検索を行う。
    Private Sub SearchDataTable(ByRef ResultStockTable As DataTable, ByVal SearchTable As DataTable, ByVal Exact_or_Pertial As String, ByVal SheetName As String)
        ' Zero-based rows 1 to 3 hold the three header values in column F1. A sheet with fewer
        ' than four rows throws here, and the exception reaches Search's handlers. A regex that
        ' finds nothing leaves the default in place, so MasterName stays "TAIO.MDB". For example,
        ' "<TRANSACTION:ABC>" yields "ABC".
        Dim TitleInScope() As Long = {1, 2, 3}
        Dim TitleRegexString() As String = {"(?<=\<SOAP-ENV:Body xmlns:TRANSACTION=""\.:TRANSACTION:).*(?="")", _
                                            "(?<=\<TRANSACTION:).*(?=\>)", _
                                            "(?<=\<MASTER_NAME\>).*(?=\</MASTER_NAME\>)"}
        Dim TitleValue() As String = {"", "", "TAIO.MDB"}
        For TitleNumber As Long = 0 To TitleRegexString.Length - 1
            Dim RegexpObj As New System.Text.RegularExpressions.Regex(TitleRegexString(TitleNumber))
            Dim match As System.Text.RegularExpressions.Match
            match = RegexpObj.Match(SearchTable.Rows(TitleInScope(TitleNumber))("F1").ToString)
            If match.Success And (match.Length <> 0) Then
                TitleValue(TitleNumber) = match.Value
            End If
        Next

        '検索するヘッダータイトルを作る
        Dim SearchTitle As String = ""
        ' Quotes are doubled so the typed text stays inside the filter's string literal: O'Neil
        ' becomes 'O''Neil'.
        Dim SearchText As String = SearchInputBox.Text.Replace("'", "''")
        If Exact_or_Pertial = "Exact" Then
            SearchTitle = " = '" + SearchText + "'"
        ElseIf Exact_or_Pertial = "Pertial" Then
            ' Only the partial search escapes wildcards; "=" already compares literally. Typing ab
            ' gives " like '%ab%'".
            SearchTitle = " like '%" + EscapeLikeText(SearchText) + "%'"
        End If

        '文字列検索実行（全件DB検索）
        For xmlcolumn As Long = 1 To SearchTable.Rows(0).ItemArray.Length
            ' Keeps the form responsive while many columns are scanned.
            Application.DoEvents()

            ' The loop stops at the first absent F name rather than letting Select throw on an
            ' unknown column.
            If Not SearchTable.Columns.Contains("F" + xmlcolumn.ToString) Then
                Exit For
            End If

            ' For column 3 this runs a filter such as "F3 like '%ab%'".
            For Each row As DataRow In SearchTable.Select("F" + xmlcolumn.ToString + SearchTitle)
                Dim RowToBeAdd As DataRow = ResultStockTable.NewRow

                RowToBeAdd("SheetName") = SheetName
                RowToBeAdd("TransactionType1") = TitleValue(0)
                RowToBeAdd("TransactionType2") = TitleValue(1)
                RowToBeAdd("MasterName") = TitleValue(2)
                RowToBeAdd("Value") = row("F" + xmlcolumn.ToString).ToString
                ' A zero-based position in the sheet table; with HDR=NO, index 0 is the sheet's
                ' first row. The same index later selects a row in the owner's grid.
                RowToBeAdd("RowNumber") = SearchTable.Rows.IndexOf(row)
                ' One-based, matching the F number of the column.
                RowToBeAdd("ColumnNumber") = xmlcolumn

                ResultStockTable.Rows.Add(RowToBeAdd)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Brackets make a DataColumn LIKE expression read the character literally, so "10%" becomes
    ''' "10[%]".
    ''' </summary>
    Private Function EscapeLikeText(ByVal Value As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In Value
            If c = "*"c OrElse c = "%"c OrElse c = "["c OrElse c = "]"c Then
                sb.Append("[").Append(c).Append("]")
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString
    End Function

    Private Sub SearchResultView_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SearchResultView.CellDoubleClick
        Dim Grid As DataGridView
        Dim DecideSheetName As String
        Dim DecideRowNumber As Long

        Grid = DirectCast(sender, DataGridView)

        ' A header-row double-click reports -1.
        If e.RowIndex < 0 Then
            Exit Sub
        End If

        DecideSheetName = Grid.Rows(e.RowIndex).Cells.Item("SheetName").Value.ToString
        DecideRowNumber = Grid.Rows(e.RowIndex).Cells.Item("RowNumber").Value

        ' Writes the sheet name to the owner's list box, selects and scrolls the owner's grid to
        ' RowNumber, then shows that grid's tab.
        If SearchType = "KUMAS" Then
            DirectCast(Owner, Form1).lbSheetName.Text = DecideSheetName
            DisplayRowInMainForm(DirectCast(Owner, Form1).DataGridViewExcel, DecideRowNumber)
            DirectCast(Owner, Form1).TabControl1.SelectedTab = DirectCast(Owner, Form1).TabPage1
        ElseIf SearchType = "BYMAS" Then
            DirectCast(Owner, Form1).BlbSheetName.Text = DecideSheetName
            DisplayRowInMainForm(DirectCast(Owner, Form1).BDataGridViewExcel, DecideRowNumber)
            DirectCast(Owner, Form1).TabControl1.SelectedTab = DirectCast(Owner, Form1).TabPage2
        End If

    End Sub

    Private Sub DisplayRowInMainForm(ByRef UsingDataGridView As DataGridView, ByVal RowNumber As Long)
        ' Clearing first leaves only the hit row selected; setting FirstDisplayedScrollingRowIndex
        ' scrolls it to the top. CInt throws on values beyond Int32.
        UsingDataGridView.ClearSelection()
        UsingDataGridView.Rows(CInt(RowNumber)).Selected = True
        UsingDataGridView.FirstDisplayedScrollingRowIndex = CInt(RowNumber)
    End Sub
End Class
