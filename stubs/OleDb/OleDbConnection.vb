' Stand-in for OLE DB / the Jet engine on Mono (whose System.Data.OleDb only throws
' NotImplementedException): OleDbConnection hands the work to SQLite through Mono.Data.Sqlite.
' The "data source" of a Jet connection string is taken as an SQLite database file.
Option Strict On
Option Explicit On

Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Keeps the connection string and its data source, and creates the inner SqliteConnection only
    ''' at Open; any change of the string disposes that connection, so the next Open makes a new
    ''' one.
    ''' </summary>
    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private _connectionString As String = ""
        Private _dataSource As String = ""
        Private _inner As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetLikeFunction))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                If State <> ConnectionState.Closed Then Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                ' Unlike the real class, this one neither requires nor uses the Provider keyword;
                ' only data source counts.
                _connectionString = If(value, "")
                _dataSource = ""
                ' Provider=...;data source=C:\x\catalog.mdb;Jet OLEDB:...;User ID=...;Password=...
                Dim b As New DbConnectionStringBuilder()
                Try
                    b.ConnectionString = _connectionString
                    Dim v As Object = Nothing
                    If b.TryGetValue("data source", v) Then _dataSource = Convert.ToString(v)
                Catch ex As ArgumentException
                    For Each part As String In _connectionString.Split(";"c)
                        Dim eq As Integer = part.IndexOf("="c)
                        If eq > 0 AndAlso part.Substring(0, eq).Trim().Equals("data source", StringComparison.OrdinalIgnoreCase) Then _dataSource = part.Substring(eq + 1).Trim()
                    Next
                End Try
                If _inner IsNot Nothing Then _inner.Dispose()
                _inner = Nothing
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _dataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This fixed string is returned even while the connection is closed, whereas the
                ' real class asks the provider and throws when closed.
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If _inner Is Nothing Then Return ConnectionState.Closed
                Return _inner.State
            End Get
        End Property

        Friend ReadOnly Property Inner As SqliteConnection
            Get
                Return _inner
            End Get
        End Property

        Public Overrides Sub Open()
            If State <> ConnectionState.Closed Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Dim file As String = JetSql.MapPath(_dataSource)
            If file = "" Then Throw New InvalidOperationException("The connection string has no data source.")
            If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Could not find file '" & _dataSource & "'.", _dataSource)
            If _inner Is Nothing Then
                Dim b As New SqliteConnectionStringBuilder()
                b.DataSource = file
                b.FailIfMissing = True
                _inner = New SqliteConnection(b.ConnectionString)
            End If
            _inner.Open()
        End Sub

        Public Overrides Sub Close()
            If _inner IsNot Nothing Then _inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("BeginTransaction requires an open and available Connection.")
            ' This returns SQLite's own transaction, not an OleDbTransaction as the real class
            ' does.
            Return _inner.BeginTransaction(isolationLevel)
        End Function

        ' Dispose(False) comes from the finalizer: it must not throw and leaves the SQLite
        ' connection to its own finalizer.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _inner IsNot Nothing Then
                Try
                    _inner.Dispose()
                Catch
                End Try
                _inner = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
