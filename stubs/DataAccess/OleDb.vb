' Stand-in for System.Data.OleDb, which Mono lacks (its classes throw, even from a finalizer).
' Compiled into each Visual Basic part that uses OLE DB (a class in the part's own sources wins over
' the framework's of the same name), with a ProjectReference to
' stubs/DataAccess/DataAccessStandIn.csproj, whose classes do the work: Jet/ACE databases and Oracle
' schemas as SQLite files, Excel workbooks read with ExcelDataReader (see Engine.cs). The same
' layer as OleDb.cs, for the Visual Basic parts; only the members the callers use.
Imports System.Data
Imports DataAccessStandIn

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Private Sub New()
        End Sub
    End Class

    Public NotInheritable Class OleDbConnection
        Inherits StandInConnection

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Protected Overrides Function NewCommand() As StandInCommand
            Return New OleDbCommand()
        End Function

        Protected Overrides Function NewTransaction() As StandInTransaction
            Return New OleDbTransaction()
        End Function

        Public Shadows Function CreateCommand() As OleDbCommand
            Return DirectCast(MyBase.CreateCommand(), OleDbCommand)
        End Function

        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            ' Only the tables schema is served here: any other schema GUID throws
            ' NotSupportedException, whereas the framework's OleDbConnection.GetOleDbSchemaTable
            ' hands the GUID to the OLE DB provider and returns whatever schema rowset the
            ' provider supports.
            If schema <> OleDbSchemaGuid.Tables Then Throw New NotSupportedException("Only OleDbSchemaGuid.Tables is supported by this stand-in.")
            Return GetTablesSchema(restrictions)
        End Function
    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits StandInTransaction
    End Class

    Public NotInheritable Class OleDbCommand
        Inherits StandInCommand

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Protected Overrides Function NewParameterCollection() As StandInParameterCollection
            Return New OleDbParameterCollection()
        End Function

        Protected Overrides Function NewParameter() As StandInParameter
            Return New OleDbParameter()
        End Function

        Protected Overrides Function NewReader(result As DataTable, recordsAffected As Integer, closeWith As StandInConnection) As StandInDataReader
            Return New OleDbDataReader(result, recordsAffected, closeWith)
        End Function

        Public Shadows Property Connection As OleDbConnection
            Get
                Return DirectCast(DbConnection, OleDbConnection)
            End Get
            Set(value As OleDbConnection)
                DbConnection = value
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return DirectCast(DbParameterCollection, OleDbParameterCollection)
            End Get
        End Property

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return DirectCast(MyBase.ExecuteReader(), OleDbDataReader)
        End Function
    End Class

    Public NotInheritable Class OleDbDataReader
        Inherits StandInDataReader

        Friend Sub New(result As DataTable, recordsAffected As Integer, closeWith As StandInConnection)
            MyBase.New(result, recordsAffected, closeWith)
        End Sub
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits StandInParameter

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits StandInParameterCollection

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter(parameterName, value)
            MyBase.Add(p)
            Return p
        End Function
    End Class

    Public NotInheritable Class OleDbDataAdapter
        Inherits StandInDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property
    End Class

End Namespace
