''' <summary>
''' Inspects and alters the schema of a table over a late-bound ADO connection: `CheckFields` tests
''' for a named column and `AddFukugouFields` adds a date column.
''' </summary>
Module BModule7


    Function CheckFields(ByVal tmpCnxn As Object, ByVal table_name As String, ByVal fieldname As String) As Boolean
        Dim rs3 As Object
        Dim i As Integer
        Dim ret_check As Boolean

        rs3 = CreateObject("ADODB.Recordset")
        ' Closing brackets are stripped from `table_name` so that it cannot end the bracketed name
        ' early.
        rs3.Source = "SELECT * From [" & Replace(table_name, "]", "") & "];"
        rs3.CursorType = "3"
        rs3.LockType = "2"
        rs3.ActiveConnection = tmpCnxn
        rs3.Open()
        ret_check = False

        For i = 0 To rs3.Fields.Count - 1
            If rs3.Fields(i).Name = fieldname Then
                ret_check = True
                Exit For
            End If
        Next
        rs3.Close()
        rs3 = Nothing
        CheckFields = ret_check

    End Function

    Function AddFukugouFields(ByVal tmpCnxn As Object, ByVal table_name As String) As Integer
        Dim sql As String

        ' No return value is assigned, so callers always get 0.
        sql = "ALTER TABLE [" & Replace(table_name, "]", "") & "] ADD KAKIKAEMOTO_HAISHI_DATE date"
        tmpCnxn.Execute(sql)
    End Function

End Module
