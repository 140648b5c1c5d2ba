' Stand-in for Windows' Jet OLE DB provider (System.Data.OleDb), which does not run here. It keeps
' the provider's names, with only the members that Module1 calls, and hands the work on to
' Microsoft.Data.Sqlite: the Data Source of the Jet connection string is opened as an SQLite file.

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        VarChar = 200
    End Enum

    Public Class OleDbConnection
        Inherits SqliteConnection

        Public Sub New(connectionString As String)
            ' Only Data Source is read from the connection string; Provider and every other key
            ' are ignored, unlike OleDb, which needs Provider. SQLite's default mode also creates
            ' a missing file, where Jet fails to open it.
            MyBase.New(New SqliteConnectionStringBuilder With {
                .DataSource = CStr(New DbConnectionStringBuilder With {.ConnectionString = connectionString}("Data Source")),
                .Pooling = False}.ToString)
        End Sub

        Public Overrides Function GetSchema(collectionName As String) As DataTable
            ' Tables gives a single TABLE_NAME column listing SQLite tables, unlike OleDb's, which
            ' adds TABLE_TYPE and more columns.
            If collectionName <> "Tables" Then Return MyBase.GetSchema(collectionName)
            Dim tables As New DataTable(collectionName)
            tables.Columns.Add("TABLE_NAME", GetType(String))
            Using command As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table' ORDER BY name", Me)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        tables.Rows.Add(reader.GetString(0))
                    End While
                End Using
            End Using
            Return tables
        End Function
    End Class

    Public Class OleDbParameter
        Inherits SqliteParameter

        Public Sub New(name As String, size As Integer, sourceColumn As String)
            MyBase.New(name, SqliteType.Text, size, sourceColumn)
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly parameters As SqliteParameterCollection

        Public Sub New(parameters As SqliteParameterCollection)
            Me.parameters = parameters
        End Sub

        Public Function Add(name As String, type As OleDbType, size As Integer, sourceColumn As String) As OleDbParameter
            ' The type argument is ignored and every parameter is Text, unlike OleDb, where the
            ' type argument sets the parameter's type.
            Dim parameter As New OleDbParameter(name, size, sourceColumn)
            parameters.Add(parameter)
            Return parameter
        End Function

        Public Function AddWithValue(name As String, value As Object) As SqliteParameter
            Return parameters.AddWithValue(name, value)
        End Function
    End Class

    Public Class OleDbCommand
        Inherits SqliteCommand

        Public Sub New()
        End Sub

        Public Sub New(commandText As String, connection As OleDbConnection)
            MyBase.New(commandText, connection)
        End Sub

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return New OleDbParameterCollection(MyBase.Parameters)
            End Get
        End Property

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(MyBase.ExecuteReader())
        End Function
    End Class

    ''' <summary>A whole data reader over SQLite's, so that DataTable.Load can take it.</summary>
    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly reader As SqliteDataReader

        Public Sub New(reader As SqliteDataReader)
            Me.reader = reader
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return reader.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return reader.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return reader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return reader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return reader.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return reader(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return reader(name)
            End Get
        End Property

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return reader.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return reader.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return reader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return reader.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return reader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return reader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return reader.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return reader.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return reader.GetDouble(ordinal)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return reader.GetEnumerator()
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return reader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return reader.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return reader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return reader.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return reader.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return reader.GetInt64(ordinal)
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return reader.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return reader.GetOrdinal(name)
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return reader.GetSchemaTable()
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return reader.GetString(ordinal)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return reader.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Return reader.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return reader.IsDBNull(ordinal)
        End Function

        Public Overrides Function NextResult() As Boolean
            Return reader.NextResult()
        End Function

        Public Overrides Function Read() As Boolean
            Return reader.Read()
        End Function

        Public Overrides Sub Close()
            reader.Close()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then reader.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return CType(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand As OleDbCommand
            Get
                Return CType(MyBase.InsertCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Public Shadows Property UpdateCommand As OleDbCommand
            Get
                Return CType(MyBase.UpdateCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property

        Public Shadows Property DeleteCommand As OleDbCommand
            Get
                Return CType(MyBase.DeleteCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property
    End Class

End Namespace
