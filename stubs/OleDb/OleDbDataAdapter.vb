' Stand-in for OLE DB / the Jet engine on Mono: OleDbDataAdapter and OleDbCommandBuilder on top of
' the OleDbCommand stand-in, so Fill and Update (with INSERT/UPDATE/DELETE generated from a
' single-table SELECT) run against SQLite through Mono.Data.Sqlite.
Option Strict On
Option Explicit On

Imports System.Data.Common

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' OleDbCommandBuilder attaches to the adapter's RowUpdating event, which the adapter raises
    ''' from OnRowUpdating, so the base builder can supply its generated commands for each row
    ''' during Update.
    ''' </summary>
    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        ''' <summary>Raised before each row's command runs; the command builder hooks in here.</summary>
        Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Me.New(New OleDbCommand(selectCommandText, selectConnection))
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Me.New(New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString)))
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub
    End Class

    Public NotInheritable Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New()
            QuotePrefix = "["
            QuoteSuffix = "]"
        End Sub

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            Me.New()
            DataAdapter = adapter
        End Sub

        ' OLE DB style: "?" markers, bound by position.
        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "?"
        End Function

        Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return "@" & parameterName
        End Function

        ''' <summary>
        ''' The body is empty here, so parameters keep their default types, whereas the real builder
        ''' sets each parameter's OleDbType, precision and scale from the schema.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal row As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        End Sub

        ' SQLite names the catalog "main"; the generated statements use the bare table name.
        Protected Overrides Function GetSchemaTable(ByVal sourceCommand As DbCommand) As DataTable
            Using reader As DbDataReader = sourceCommand.ExecuteReader(CommandBehavior.KeyInfo Or CommandBehavior.SchemaOnly)
                Dim schema As DataTable = reader.GetSchemaTable()
                For Each name As String In New String() {"BaseCatalogName", "BaseSchemaName"}
                    If schema.Columns.Contains(name) Then
                        schema.Columns(name).ReadOnly = False
                        For Each row As DataRow In schema.Rows
                            row(name) = DBNull.Value
                        Next
                    End If
                Next
                Return schema
            End Using
        End Function

        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
            Dim a As OleDbDataAdapter = DirectCast(adapter, OleDbDataAdapter)
            If adapter Is DataAdapter Then
                RemoveHandler a.RowUpdating, AddressOf OnRowUpdating
            Else
                AddHandler a.RowUpdating, AddressOf OnRowUpdating
            End If
        End Sub

        Private Sub OnRowUpdating(ByVal sender As Object, ByVal e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub
    End Class

End Namespace
