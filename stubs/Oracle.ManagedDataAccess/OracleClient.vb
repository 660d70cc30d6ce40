' Stand-in for the Oracle client library (Oracle.ManagedDataAccess.Client), which cannot be had on these machines.
' It holds only the types and members the project's files call. No Oracle server runs here: OracleConnection.Open
' always fails with a clear message, so every Oracle path runs up to the connection and takes its error branch.
' Commands keep their text and parameters (bound by position, as the callers expect) but need an open connection.

Namespace Oracle.ManagedDataAccess.Client

    Public Class OracleConnection
        Implements IDisposable

        Private mConnectionString As String = ""
        Private mState As ConnectionState = ConnectionState.Closed

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            mConnectionString = connectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return mState
            End Get
        End Property

        ''' <summary>
        ''' Every call throws InvalidOperationException, so State never becomes Open. The real
        ''' OracleConnection opens a session, and when the server cannot be reached it throws
        ''' OracleException, which a Catch filtered on OracleException would not see here.
        ''' </summary>
        Public Sub Open()
            If String.IsNullOrEmpty(mConnectionString) Then
                Throw New InvalidOperationException("Oracle: the connection string has not been set.")
            End If
            Throw New InvalidOperationException("Oracle: cannot connect, no Oracle server or Oracle client is available on this machine (the Oracle client is a stand-in).")
        End Sub

        Public Sub Close()
            mState = ConnectionState.Closed
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OracleParameter
        Private mParameterName As String
        Private mValue As Object

        Public Sub New(ByVal parameterName As String, ByVal value As Object)
            mParameterName = parameterName
            mValue = value
        End Sub

        Public ReadOnly Property ParameterName() As String
            Get
                Return mParameterName
            End Get
        End Property

        ''' <summary>
        ''' This property is read-only, and a parameter can only be built with the two-argument
        ''' constructor. The real OracleParameter also has a parameterless constructor and lets
        ''' Value be set after creation.
        ''' </summary>
        Public ReadOnly Property Value() As Object
            Get
                Return mValue
            End Get
        End Property
    End Class

    Public Class OracleParameterCollection
        Private mList As New List(Of OracleParameter)

        Public Function Add(ByVal parameter As OracleParameter) As OracleParameter
            mList.Add(parameter)
            Return parameter
        End Function

        Public Sub Clear()
            mList.Clear()
        End Sub
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Private mParameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal conn As OracleConnection)
            CommandText = cmdText
            Connection = conn
        End Sub

        Public Property Connection As OracleConnection
        Public Property CommandType As CommandType = CommandType.Text
        Public Property CommandText As String = ""

        Public ReadOnly Property Parameters() As OracleParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Private Sub CheckConnection()
            If Connection Is Nothing Then
                Throw New InvalidOperationException("Oracle: the command has no connection.")
            End If
            If Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("Oracle: the connection is not open.")
            End If
            ' An open connection cannot be had here (OracleConnection.Open always fails).
            Throw New InvalidOperationException("Oracle: no Oracle server is available on this machine.")
        End Sub

        Public Function ExecuteNonQuery() As Integer
            CheckConnection()
            Return 0
        End Function

        Public Function ExecuteScalar() As Object
            CheckConnection()
            Return Nothing
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OracleDataReader
            CheckConnection()
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mParameters.Clear()
        End Sub
    End Class

    Public Class OracleDataReader
        Implements IDisposable

        Private mColumns As String()
        Private mRows As List(Of Object())
        Private mIndex As Integer = -1
        Private mClosed As Boolean

        Friend Sub New(ByVal columns As String(), ByVal rows As List(Of Object()))
            mColumns = columns
            mRows = rows
        End Sub

        Public Function Read() As Boolean
            If mClosed Then Throw New InvalidOperationException("Oracle: the reader is closed.")
            mIndex += 1
            Return mIndex < mRows.Count
        End Function

        ''' <summary>
        ''' Only lookup by column name exists here. The real reader also takes a column ordinal and
        ''' has typed getters such as GetString.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal columnName As String) As Object
            Get
                If mIndex < 0 OrElse mIndex >= mRows.Count Then
                    Throw New InvalidOperationException("Oracle: no current row.")
                End If
                Dim i As Integer = Array.FindIndex(mColumns, Function(c) String.Equals(c, columnName, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New IndexOutOfRangeException(columnName)
                Dim v As Object = mRows(mIndex)(i)
                If v Is Nothing Then Return DBNull.Value
                Return v
            End Get
        End Property

        Public Sub Close()
            mClosed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

End Namespace
