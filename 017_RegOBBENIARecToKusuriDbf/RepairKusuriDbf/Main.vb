Option Strict Off

''' <summary>
''' The repair of a drug master table (kusuri.dbf of a master generation) that RegOBBENIARecToKusuriDbf calls
''' for kusuri16.dbf (Button9: Repair(120584, 0)). It is a separate assembly of the program, not in the
''' repository: written here from that call. Like the program it reaches the master through OLEMAS32 and the
''' table through the DBF engine (pantb32), and it writes what it did to RepairKusuriDbfLog.txt in the working
''' folder.
''' </summary>
Public Class Main

    Private Const LogFile As String = "RepairKusuriDbfLog.txt"

    ''' <summary>
    ''' Repairs the kusuri table of the generation in force on cvisit (120584 = 2024/04/01: kusuri16.dbf). A live
    ''' record that repeats an earlier one in KU_ID, KU_NCODE, KU_SEQ and KU_KIGEN gets the deletion mark, for a
    ''' lookup by key and date would find either; then the table's indexes are built again from its records.
    ''' mode is 0 as the program calls it; no other value is defined.
    ''' </summary>
    Public Sub Repair(ByVal cvisit As Integer, ByVal mode As Integer)
        Dim dbMain As Object = CreateObject("OLEMAS32.DRSOLEDBMAIN")
        Dim pool As Object = dbMain.CreateObject("DrsOleMasVerKusuri").GetPool(cvisit)
        If pool Is Nothing Then
            Log("cvisit=" & cvisit & "のマスタがありません。")
            Return
        End If
        Dim table As String = pool.GetTblName()
        Dim indexes As New List(Of String)
        Do
            Dim name As String = pool.GetNdxName(indexes.Count + 1)
            If name = "" Then Exit Do
            indexes.Add(name)
        Loop
        Log(DateTime.Now.ToString & " " & table & "の修復開始")

        Dim pantb As Object = CreateObject("pantb32.CPantbCtrl")
        If pantb.OpenDB(table, String.Join(",", indexes.ToArray())) <> 0 Then
            Log(table & "のオープンに失敗しました")
            Return
        End If
        If indexes.Count > 0 Then pantb.AttachIndex(indexes(0))

        Dim seen As New HashSet(Of String)
        Dim removed As Integer = 0
        Dim count As Integer = pantb.Select(1)
        Do While count > 0
            pantb.MoveTop()
            For i As Integer = 1 To count
                Dim fields As String = pantb.GetFields()
                Dim key As String = FieldValue(fields, "KU_ID") & " " & FieldValue(fields, "KU_NCODE") & " " & _
                    FieldValue(fields, "KU_SEQ") & " " & FieldValue(fields, "KU_KIGEN")
                If Not seen.Add(key) Then
                    pantb.SetDeleteMark(1)
                    pantb.StoreToDB(1)
                    removed += 1
                    Log("重複レコードを削除しました KU_ID,KU_NCODE,KU_SEQ,KU_KIGEN=" & key.Replace(" ", ","))
                End If
                pantb.MoveNext()
            Next
            count = pantb.Select(2)
        Loop

        For Each name As String In indexes
            If pantb.CreateIndexEx(name, "", "") <> 0 Then Log(name & "の再作成に失敗しました")
        Next
        pantb.CloseDB()
        Log(DateTime.Now.ToString & " " & table & "の修復終了 (" & seen.Count & "件のレコード、重複" & removed & "件を削除、" & indexes.Count & "個のインデックスを再作成)")
    End Sub

    ' A field's value in the engine's "NAME T LEN VALUE,..." form (the key fields are numbers, never quoted).
    Private Shared Function FieldValue(ByVal fields As String, ByVal name As String) As String
        For Each item As String In fields.TrimStart("*"c).Split(","c)
            Dim words() As String = item.Trim().Split(" "c)
            If words.Length >= 4 AndAlso words(0) = name Then Return words(3)
        Next
        Return ""
    End Function

    Private Shared Sub Log(ByVal text As String)
        Using sw As New System.IO.StreamWriter(LogFile, True)
            sw.WriteLine(text)
        End Using
    End Sub
End Class
