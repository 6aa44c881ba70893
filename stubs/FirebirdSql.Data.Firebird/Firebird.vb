' Stand-in for the old Firebird ADO.NET provider (namespace FirebirdSql.Data.Firebird): only the
' members that the parts call, each handed on to FirebirdSql.Data.FirebirdClient in embedded mode
' over this host's Firebird (libfbclient.so.2). Windows paths reach Firebird with "/" separators.
Imports FbClient = FirebirdSql.Data.FirebirdClient

Namespace FirebirdSql.Data.Firebird

    Public Enum FbServerType
        [Default] = 0
        Embedded = 1
    End Enum

    Public Class FbConnectionStringBuilder
        Public Property Database As String
        Public Property UserID As String
        Public Property Password As String
        Public Property ServerType As FbServerType
        Public Property Dialect As Integer = 3

        Friend Shared Function HostPath(path As String) As String
            Return If(path, "").Replace("\", "/")
        End Function

        Public Overrides Function ToString() As String
            Dim b As New FbClient.FbConnectionStringBuilder With {
                .Database = HostPath(Database), .UserID = UserID, .Password = Password,
                .Dialect = Dialect, .Pooling = False, .ClientLibrary = "libfbclient.so.2",
                .ServerType = If(ServerType = FbServerType.Embedded, FbClient.FbServerType.Embedded, FbClient.FbServerType.Default)}
            Return b.ToString()
        End Function
    End Class

    Public Class FbConnection
        Implements IDisposable

        Private inner As FbClient.FbConnection
        Public Property ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(inner Is Nothing, ConnectionState.Closed, inner.State)
            End Get
        End Property

        ''' <summary>The live connection; a new one when the connection string has changed.</summary>
        Friend ReadOnly Property Live As FbClient.FbConnection
            Get
                If inner Is Nothing OrElse (inner.State = ConnectionState.Closed AndAlso inner.ConnectionString <> ConnectionString) Then
                    inner = New FbClient.FbConnection(ConnectionString)
                End If
                Return inner
            End Get
        End Property

        Public Sub Open()
            Live.Open()
        End Sub

        Public Sub Close()
            If inner IsNot Nothing Then inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Public Shared Sub ClearAllPools()
            FbClient.FbConnection.ClearAllPools()
        End Sub
    End Class

    Public Class FbParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
        End Sub
    End Class

    Public Class FbParameterCollection
        Inherits List(Of FbParameter)

        Public Overloads Function Add(parameterName As String, value As Object) As FbParameter
            Return Add(New FbParameter(parameterName, value))
        End Function

        Public Overloads Function Add(parameter As FbParameter) As FbParameter
            MyBase.Add(parameter)
            Return parameter
        End Function
    End Class

    ''' <summary>Keeps its connection, so a command made before the connection string is set runs on it once set.</summary>
    Public Class FbCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As FbConnection
        Public ReadOnly Property Parameters As New FbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(commandText As String, connection As FbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Friend Function ToClient() As FbClient.FbCommand
            Dim cmd As New FbClient.FbCommand(CommandText, Connection.Live)
            For Each p In Parameters
                cmd.Parameters.AddWithValue(p.ParameterName, If(p.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As FbDataReader
            Return New FbDataReader(ToClient().ExecuteReader())
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd = ToClient()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = ToClient()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Dispose does nothing in this stub, whereas the provider's FbCommand releases its
        ''' statement.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class FbDataReader
        Implements IDisposable

        Private ReadOnly inner As FbClient.FbDataReader

        Friend Sub New(inner As FbClient.FbDataReader)
            Me.inner = inner
        End Sub

        Public Function Read() As Boolean
            Return inner.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return inner(name)
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return inner.IsClosed
            End Get
        End Property

        Public Sub Close()
            inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            inner.Dispose()
        End Sub
    End Class

    Public Class FbDataAdapter
        Implements IDisposable

        Private inner As FbClient.FbDataAdapter
        Private builder As FbClient.FbCommandBuilder
        Friend HasBuilder As Boolean
        Public Property SelectCommand As FbCommand
        ''' <summary>
        ''' DeleteCommand is stored but never used: Update relies only on what the command builder
        ''' makes, unlike a DbDataAdapter, which runs the DeleteCommand set on it for deleted rows.
        ''' </summary>
        Public Property DeleteCommand As FbCommand
        Public Property MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, connection As FbConnection)
            SelectCommand = New FbCommand(selectCommandText, connection)
        End Sub

        Public Function Fill(dataSet As DataSet, startRecord As Integer, maxRecords As Integer, srcTable As String) As Integer
            inner = New FbClient.FbDataAdapter(SelectCommand.ToClient()) With {.MissingSchemaAction = MissingSchemaAction}
            If HasBuilder Then builder = New FbClient.FbCommandBuilder(inner)
            Return inner.Fill(dataSet, startRecord, maxRecords, srcTable)
        End Function

        ''' <summary>Sends the changed rows, with the commands that the command builder makes.</summary>
        Public Function Update(dataSet As DataSet, srcTable As String) As Integer
            ' Here Update works only after Fill has created inner, whereas a DbDataAdapter can
            ' update a DataSet it never filled.
            Return inner.Update(dataSet, srcTable)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If inner IsNot Nothing Then inner.Dispose()
        End Sub
    End Class

    Public Class FbCommandBuilder
        ''' <summary>
        ''' The stub only flags the adapter and builds the real FbCommandBuilder at Fill, instead of
        ''' attaching to the adapter when constructed.
        ''' </summary>
        Public Sub New(adapter As FbDataAdapter)
            adapter.HasBuilder = True
        End Sub
    End Class

End Namespace
