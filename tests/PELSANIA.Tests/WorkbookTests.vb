Imports System.Windows.Forms

''' <summary>
''' The agent workbook on the drug/procedure tab: choosing it, its sheet list, the sheet preview
''' and the search.
''' </summary>
Public Class WorkbookTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so each test gets its own tree from
    ''' MakeTree, and Dispose removes it.
    ''' </summary>
    Private ReadOnly root As String = MakeTree()
    ''' <summary>
    ''' This is assigned inside each test, so it stays Nothing if a test fails before StartForm
    ''' returns.
    ''' </summary>
    Private form As PELSANIA.Form1

    Private ReadOnly Property SheetList As ListBox
        Get
            ' The form's controls are private and are reached by name through Member, so a renamed
            ' control only fails here, at run time, in the cast.
            Return DirectCast(Member(form, "lbSheetName"), ListBox)
        End Get
    End Property

    Private ReadOnly Property Grid As DataGridView
        Get
            Return DirectCast(Member(form, "DataGridViewExcel"), DataGridView)
        End Get
    End Property

    <Fact>
    Public Sub ChooseWorkbook_ListsItsSheetsInRunOrder()
        ' The copy gets a different name from its source, so the assertions below can only pass if
        ' the form takes the path that the dialog returns.
        Dim chosen As String = Path.Combine(root, "UPDAGENT_KUMAS_20250501.xls")
        File.Copy(Path.Combine(Torvilio(root), "UPDAGENT_KUMAS_20250401.xls"), chosen)
        form = StartForm(root)
        ' Mono's file dialog opens in the folder it last showed (kept in ~/.mono/mwf_config), and
        ' waits for ever when that folder is gone: it opens in the sample tree.
        GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig").GetMethod("SetValue", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {"FileDialog", "LastFolder", root})
        ' The click has to run inside this Using block, while Dialogs holds FileToOpen for the
        ' dialog that the click opens.
        Using d As New Dialogs With {.FileToOpen = chosen}
            DirectCast(Member(form, "btnFileSelect"), Button).PerformClick()
        End Using
        Assert.Equal(chosen, CStr(GetMain("KuExcelName")))
        Assert.Equal(chosen, DirectCast(Member(form, "lblUPDAGENT_KUMAS_FILEPATH"), Label).Text)
        ' The order is checked as well as the names: "reqenv" comes first, then the dated sheets
        ' with their numbered suffixes.
        Assert.Equal({"reqenv", "20240601", "20240601-2", "20240601-3", "20240601-4"}, SheetList.Items.Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub SelectSheet_PreviewsItInTheGridAndACellClickShowsItsValue()
        form = StartForm(root)
        SheetList.SelectedIndex = 1
        ' Pump runs until the grid holds more than 10 rows, which is enough for rows 9 and 10 to
        ' be read below.
        Pump(Function() Grid.Rows.Count > 10)
        ' HDR=NO: sheet row 10 (the field names) is grid row 9.
        Assert.Equal("KU_ID", CStr(Grid.Rows(9).Cells(0).Value))
        ' The rows above the field names are loaded as data too: grid row 2 is sheet row 3.
        Assert.Equal("<TRANSACTION:APPEND>", CStr(Grid.Rows(2).Cells(0).Value))
        Grid.CurrentCell = Grid.Rows(10).Cells(2)
        ' The handler is called directly for column 2, row 10, which is the same cell made current
        ' above.
        Member(form, "DataGridViewExcel_CellClick", Grid, New DataGridViewCellEventArgs(2, 10))
        Assert.Equal("テスト錠１０ｍｇ", DirectCast(Member(form, "ToolStripStatusLabel1"), ToolStripStatusLabel).Text)
    End Sub

    <Fact>
    Public Sub Search_FindsExactAndPartialHitsAndJumpsToOne()
        form = StartForm(root)
        DirectCast(Member(form, "KuSearchButton"), Button).PerformClick()
        ' Single fails if no SearchForm is open, or if more than one is.
        Dim search As Form = Application.OpenForms.OfType(Of PELSANIA.SearchForm)().Single()
        Dim results As DataGridView = DirectCast(Member(search, "SearchResultView"), DataGridView)
        DirectCast(Member(search, "SearchInputBox"), TextBox).Text = "錠"
        DirectCast(Member(search, "ExactMatchSearchButton"), Button).PerformClick()
        ' An exact match needs the whole cell value, so "錠" alone finds no rows, while the partial
        ' search for "ｍｇ" below finds hits on two sheets.
        Assert.Equal(0, results.Rows.Count)
        DirectCast(Member(search, "SearchInputBox"), TextBox).Text = "ｍｇ"
        DirectCast(Member(search, "PertialMatchSearchButton"), Button).PerformClick()
        Assert.Equal({"20240601", "20240601-2"}, results.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("SheetName").Value)).ToArray())
        Assert.Equal("UPDATE", CStr(results.Rows(1).Cells("TransactionType2").Value))
        DirectCast(Member(search, "SearchInputBox"), TextBox).Text = "8.50"
        DirectCast(Member(search, "ExactMatchSearchButton"), Button).PerformClick()
        ' "8.50" gives exactly one hit, and the double click below uses it as result row 0.
        Assert.Equal(1, results.Rows.Count)

        ' A double click on the hit opens its sheet and selects its row.
        Member(search, "SearchResultView_CellDoubleClick", results, New DataGridViewCellEventArgs(0, 0))
        Pump(Function() Grid.Rows.Count > 10)
        Assert.Equal("20240601-2", CStr(SheetList.SelectedItem))
        ' Row 10 is the first grid row after the field names on row 9.
        Assert.Equal(10, Grid.SelectedRows(0).Index)
        ' A SearchForm left open would stay in Application.OpenForms and could make Single fail in
        ' a later search test.
        search.Close()
    End Sub

    <Fact>
    Public Sub Search_DoubleClickOnTheColumnHeaderOpensNoSheet()
        form = StartForm(root)
        DirectCast(Member(form, "KuSearchButton"), Button).PerformClick()
        Using search As Form = Application.OpenForms.OfType(Of PELSANIA.SearchForm)().Single()
            Dim results As DataGridView = DirectCast(Member(search, "SearchResultView"), DataGridView)
            DirectCast(Member(search, "SearchInputBox"), TextBox).Text = "8.50"
            DirectCast(Member(search, "ExactMatchSearchButton"), Button).PerformClick()
            ' The selection is recorded before the header double click, so the assertion can show
            ' that it did not move.
            Dim selected As Integer = SheetList.SelectedIndex
            ' The header's row index is -1.
            Member(search, "SearchResultView_CellDoubleClick", results, New DataGridViewCellEventArgs(0, -1))
            Assert.Equal(selected, SheetList.SelectedIndex)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This check skips disposal when the test never got as far as StartForm.
        If form IsNot Nothing Then form.Dispose()
        RemoveTree(root)
    End Sub
End Class
