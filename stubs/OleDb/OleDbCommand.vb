' Stand-in for OLE DB / the Jet engine on Mono: OleDbCommand, its parameters and data reader.
' Each execution translates the Jet SQL (see JetSql.vb) and runs it as a Mono.Data.Sqlite command,
' binding the parameters by position as OLE DB does.
Option Strict On
Option Explicit On

Imports System.Collections
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>The OleDbType values the stand-in knows (numbers as in OLE DB).</summary>
    Public Enum OleDbType
        Empty = 0
        SmallInt = 2
        [Integer] = 3
        [Double] = 5
        [Date] = 7
        [Boolean] = 11
        TinyInt = 16
        UnsignedTinyInt = 17
        BigInt = 20
        DBDate = 133
        DBTimeStamp = 135
        VarChar = 200
        LongVarChar = 201
        VarWChar = 202
        LongVarWChar = 203
    End Enum

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private _commandText As String = ""
        Private _connection As OleDbConnection
        Private _transaction As DbTransaction
        Private _timeout As Integer = 30
        Private _commandType As CommandType = CommandType.Text
        Private _rowSource As UpdateRowSource = UpdateRowSource.Both
        Private _designTimeVisible As Boolean = True
        Private ReadOnly _parameters As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            _connection = connection
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return _commandText
            End Get
            Set(ByVal value As String)
                _commandText = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
            Get
                Return _timeout
            End Get
            Set(ByVal value As Integer)
                _timeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return _commandType
            End Get
            Set(ByVal value As CommandType)
                _commandType = value
            End Set
        End Property

        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return _rowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                _rowSource = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean
            Get
                Return _designTimeVisible
            End Get
            Set(ByVal value As Boolean)
                _designTimeVisible = value
            End Set
        End Property

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As OleDbConnection)
                _connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As DbConnection)
                _connection = DirectCast(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _transaction
            End Get
            Set(ByVal value As DbTransaction)
                _transaction = value
            End Set
        End Property

        ''' <summary>
        ''' Cancel and Prepare have empty bodies in this stub, unlike the real OleDbCommand, whose
        ''' Prepare needs an open connection and whose Cancel asks the provider to stop a running
        ''' command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = BuildCommand("ExecuteNonQuery")
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = BuildCommand("ExecuteScalar")
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(ExecuteDbDataReader(behavior))
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Dim cmd As SqliteCommand = BuildCommand("ExecuteReader")
            Dim reader As DbDataReader = cmd.ExecuteReader(behavior)
            cmd.Dispose() ' an open reader keeps the statement and disposes the command when it closes
            Return reader
        End Function

        ''' <summary>The SQLite command for the current text, connection and parameters.</summary>
        Private Function BuildCommand(ByVal method As String) As SqliteCommand
            If _connection Is Nothing Then Throw New InvalidOperationException(method & ": Connection property has not been initialized.")
            If _connection.State <> ConnectionState.Open Then Throw New InvalidOperationException(method & " requires an open and available Connection. The connection's current state is closed.")
            Dim text As String = _commandText
            If _commandType = CommandType.TableDirect Then text = "SELECT * FROM [" & text & "]"
            ' The real OleDbCommand runs a stored procedure (for Jet, a saved query) by its name,
            ' but this stub throws NotSupportedException for that command type.
            If _commandType = CommandType.StoredProcedure Then Throw New NotSupportedException("Stored procedures are not supported.")
            Dim count As Integer
            Dim sql As String = JetSql.Translate(text, count)
            ' Too few parameters give InvalidOperationException in this stub, whereas the real
            ' class over Jet reports this message as an OleDbException.
            If count > _parameters.Count Then Throw New InvalidOperationException("No value given for one or more required parameters.")
            Dim cmd As New SqliteCommand(sql, _connection.Inner)
            cmd.CommandTimeout = _timeout
            ' A transaction that is not a SqliteTransaction is left off the command, and nothing
            ' checks it against the connection; the real class throws when the command's
            ' transaction is missing or differs from the connection's pending one.
            Dim tx As SqliteTransaction = TryCast(_transaction, SqliteTransaction)
            If tx IsNot Nothing Then cmd.Transaction = tx
            For n As Integer = 0 To count - 1
                cmd.Parameters.Add(New SqliteParameter(JetSql.ParamPrefix & n.ToString(Globalization.CultureInfo.InvariantCulture), _parameters(n).SqliteValue()))
            Next
            Return cmd
        End Function
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Private _name As String = ""
        Private _value As Object
        Private _oleDbType As OleDbType = OleDbType.VarWChar
        Private _dbType As DbType = DbType.String
        Private _direction As ParameterDirection = ParameterDirection.Input
        Private _isNullable As Boolean
        Private _size As Integer
        Private _sourceColumn As String = ""
        Private _sourceVersion As DataRowVersion = DataRowVersion.Current
        Private _nullMapping As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            ' The value sets no type in this stub, so OleDbType stays VarWChar and DbType stays
            ' String, unlike the real class, which infers both from the value's type.
            _value = value
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
        End Sub

        Public Property OleDbType As OleDbType
            Get
                Return _oleDbType
            End Get
            Set(ByVal value As OleDbType)
                _oleDbType = value
                Select Case value
                    Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp : _dbType = DbType.DateTime
                    Case OleDbType.Integer : _dbType = DbType.Int32
                    Case OleDbType.SmallInt : _dbType = DbType.Int16
                    Case OleDbType.UnsignedTinyInt : _dbType = DbType.Byte
                    Case OleDbType.BigInt : _dbType = DbType.Int64
                    Case OleDbType.Double : _dbType = DbType.Double
                    Case OleDbType.Boolean : _dbType = DbType.Boolean
                    ' TinyInt, VarChar and LongVarChar fall to DbType.String here, unlike the real
                    ' class, which gives SByte for TinyInt and AnsiString for the other two.
                    Case Else : _dbType = DbType.String
                End Select
            End Set
        End Property

        Public Overrides Property DbType As DbType
            Get
                Return _dbType
            End Get
            Set(ByVal value As DbType)
                _dbType = value
                Select Case value
                    ' Every date kind becomes OleDbType.Date here, unlike the real class, which
                    ' maps DbType.Date to DBDate and DbType.DateTime to DBTimeStamp.
                    Case DbType.Date, DbType.DateTime, DbType.DateTime2 : _oleDbType = OleDbType.Date
                    Case DbType.Int32 : _oleDbType = OleDbType.Integer
                    Case DbType.Int16 : _oleDbType = OleDbType.SmallInt
                    Case DbType.Byte : _oleDbType = OleDbType.UnsignedTinyInt
                    Case DbType.Int64 : _oleDbType = OleDbType.BigInt
                    Case DbType.Double : _oleDbType = OleDbType.Double
                    Case DbType.Boolean : _oleDbType = OleDbType.Boolean
                    ' AnsiString and AnsiStringFixedLength become VarWChar here, where the real
                    ' class gives VarChar and Char.
                    Case Else : _oleDbType = OleDbType.VarWChar
                End Select
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            OleDbType = OleDbType.VarWChar
        End Sub

        Public Overrides Property ParameterName As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Overrides Property Value As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                _value = value
            End Set
        End Property

        Public Overrides Property Direction As ParameterDirection
            Get
                Return _direction
            End Get
            Set(ByVal value As ParameterDirection)
                _direction = value
            End Set
        End Property

        Public Overrides Property IsNullable As Boolean
            Get
                Return _isNullable
            End Get
            Set(ByVal value As Boolean)
                _isNullable = value
            End Set
        End Property

        Public Overrides Property Size As Integer
            Get
                Return _size
            End Get
            Set(ByVal value As Integer)
                _size = value
            End Set
        End Property

        Public Overrides Property SourceColumn As String
            Get
                Return _sourceColumn
            End Get
            Set(ByVal value As String)
                _sourceColumn = If(value, "")
            End Set
        End Property

        Public Overrides Property SourceVersion As DataRowVersion
            Get
                Return _sourceVersion
            End Get
            Set(ByVal value As DataRowVersion)
                _sourceVersion = value
            End Set
        End Property

        Public Overrides Property SourceColumnNullMapping As Boolean
            Get
                Return _nullMapping
            End Get
            Set(ByVal value As Boolean)
                _nullMapping = value
            End Set
        End Property

        ''' <summary>The value as stored in SQLite: dates as "yyyy-MM-dd HH:mm:ss" text.</summary>
        Friend Function SqliteValue() As Object
            Dim v As Object = _value
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            If TypeOf v Is DateTime Then Return JetSql.FormatDate(DirectCast(v, DateTime))
            If TypeOf v Is DateTimeOffset Then Return JetSql.FormatDate(DirectCast(v, DateTimeOffset).DateTime)
            If _dbType = DbType.DateTime AndAlso TypeOf v Is String Then
                Dim d As DateTime
                If JetSql.TryParseDate(DirectCast(v, String), d) Then Return JetSql.FormatDate(d)
            End If
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), -1, 0) ' Jet's True is -1
            If TypeOf v Is Char Then Return v.ToString()
            Return v
        End Function
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _items As New List(Of OleDbParameter)()

        ''' <summary>
        ''' The Add methods here accept null and a parameter already held by another collection; the
        ''' real collection throws ArgumentNullException and ArgumentException for those.
        ''' </summary>
        Public Overloads Function Add(ByVal parameter As OleDbParameter) As OleDbParameter
            _items.Add(parameter)
            Return parameter
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal dataType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, dataType))
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overrides Function Add(ByVal value As Object) As Integer
            _items.Add(DirectCast(value, OleDbParameter))
            Return _items.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each v As Object In values
                Add(v)
            Next
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return _items(index)
            End Get
            Set(ByVal value As OleDbParameter)
                _items(index) = value
            End Set
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _items
            End Get
        End Property

        Public Overrides Sub Clear()
            _items.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            DirectCast(_items, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _items.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return _items(index)
        End Function

        Protected Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            ' For an unknown name IndexOf gives -1, so List throws ArgumentOutOfRangeException
            ' here, where the real collection throws IndexOutOfRangeException naming the
            ' parameter; RemoveAt and SetParameter by name behave the same way.
            Return _items(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return _items.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return _items.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            _items.Insert(index, DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(ByVal value As Object)
            _items.Remove(DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            _items.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            _items.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            _items(index) = DirectCast(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            _items(IndexOf(parameterName)) = DirectCast(value, OleDbParameter)
        End Sub
    End Class

    ''' <summary>Forward-only reader over the SQLite reader.</summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _r As DbDataReader

        Friend Sub New(ByVal reader As DbDataReader)
            _r = reader
        End Sub

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return _r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _r.RecordsAffected
            End Get
        End Property
        Default Public Overloads Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return _r(ordinal)
            End Get
        End Property
        Default Public Overloads Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return _r(name)
            End Get
        End Property

        Public Overrides Sub Close()
            _r.Close()
        End Sub
        Public Overrides Function Read() As Boolean
            Return _r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return _r.NextResult()
        End Function
        Public Overrides Function GetSchemaTable() As DataTable
            Return _r.GetSchemaTable()
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return _r.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return _r.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return _r.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return _r.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return _r.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(ByVal values As Object()) As Integer
            Return _r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return _r.IsDBNull(ordinal)
        End Function
        ''' <summary>
        ''' The getters that go through Convert accept any convertible stored value, such as a Long
        ''' for GetInt32 or numeric text, where the real reader throws InvalidCastException when the
        ''' column's type differs.
        ''' </summary>
        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return Convert.ToInt64(_r.GetValue(ordinal)) <> 0
        End Function
        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(_r.GetValue(ordinal))
        End Function
        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Byte(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return _r.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Char(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return _r.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(_r.GetValue(ordinal))
        End Function
        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(_r.GetValue(ordinal))
        End Function
        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(_r.GetValue(ordinal))
        End Function
        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return _r.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(_r.GetValue(ordinal))
        End Function
        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(_r.GetValue(ordinal))
        End Function
        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(_r.GetValue(ordinal))
        End Function
        ''' <summary>
        ''' Convert.ToString turns DBNull into an empty string here, where the real reader's
        ''' GetString throws InvalidCastException for a null column.
        ''' </summary>
        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return Convert.ToString(_r.GetValue(ordinal))
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then _r.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
