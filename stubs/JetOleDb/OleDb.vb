' Stand-in for System.Data.OleDb over the Jet provider (see Jet.vb): only the members that the
' program calls.
Namespace OleDb

    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public Class OleDbConnection
        Implements IDisposable

        Friend conn As SqliteConnection
        Public Property ConnectionString As String = ""

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(conn Is Nothing, ConnectionState.Closed, conn.State)
            End Get
        End Property

        Public Sub Open()
            conn = Jet.apri(ConnectionString)
        End Sub

        Public Sub Close()
            If conn IsNot Nothing Then conn.Dispose()
            conn = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    ''' <summary>
    ''' As in OLE DB, the names are only labels: the values bind to the ? marks in the order added.
    ''' </summary>
    Public Class OleDbParameterCollection
        Friend ReadOnly lista As New List(Of OleDbParameter)

        Public Function AddWithValue(ByVal strNome As String, ByVal valore As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = strNome, .Value = valore}
            lista.Add(p)
            Return p
        End Function

        ''' <summary>
        ''' The OleDbType is ignored, so the parameter gets only its name and a null value, whereas
        ''' ADO.NET's Add sets that type on it.
        ''' </summary>
        Public Function Add(ByVal strNome As String, ByVal tipo As OleDbType) As OleDbParameter
            Return AddWithValue(strNome, Nothing)
        End Function

        Friend Function valori() As IEnumerable(Of Object)
            Return lista.ConvertAll(Function(p) p.Value)
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSql As String, ByVal conn As OleDbConnection)
            CommandText = strSql
            Connection = conn
        End Sub

        Friend Function crea() As SqliteCommand
            Return Jet.comando(Connection.conn, CommandText, Parameters.valori())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Jet.esegui(Connection.conn, CommandText, Parameters.valori())
        End Function

        Public Function ExecuteReader(Optional ByVal comportamento As CommandBehavior = CommandBehavior.Default) As OleDbDataReader
            Return New OleDbDataReader(crea().ExecuteReader(comportamento))
        End Function

        ''' <summary>
        ''' Empty body: nothing is released here.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly lettore As SqliteDataReader

        Friend Sub New(ByVal lettore As SqliteDataReader)
            Me.lettore = lettore
        End Sub

        Public Function Read() As Boolean
            Return lettore.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal intColonna As Integer) As Object
            Get
                Return lettore.GetValue(intColonna)
            End Get
        End Property

        Public Function GetBytes(ByVal intColonna As Integer, ByVal lngDa As Long, ByVal buffer() As Byte, ByVal intInizio As Integer, ByVal intLunghezza As Integer) As Long
            Return lettore.GetBytes(intColonna, lngDa, buffer, intInizio, intLunghezza)
        End Function

        Public Sub Close()
            lettore.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        Public Property MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add
        Friend builder As OleDbCommandBuilder

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSql As String, ByVal conn As OleDbConnection)
            SelectCommand = New OleDbCommand(strSql, conn)
        End Sub

        ''' <summary>
        ''' Reads through the SqliteConnection made by OleDbConnection.Open, so the connection must
        ''' already be open, whereas ADO.NET's Fill opens a closed connection itself and closes it
        ''' again.
        ''' </summary>
        Public Function Fill(ByVal ds As DataSet, ByVal strTabella As String) As Integer
            Using adattatore As New SqliteDataAdapter(SelectCommand.crea())
                adattatore.MissingSchemaAction = MissingSchemaAction
                Return adattatore.Fill(ds, strTabella)
            End Using
        End Function

        ''' <summary>
        ''' Writes the table's changes back; the commands come from the OleDbCommandBuilder made on
        ''' this adapter, as in ADO.NET.
        ''' </summary>
        Public Function Update(ByVal ds As DataSet, ByVal strTabella As String) As Integer
            ' Without a command builder this throws even when the table has no changes, while
            ' ADO.NET throws only when a changed row needs a command that is missing.
            If builder Is Nothing Then
                Throw New InvalidOperationException("Update richiede un OleDbCommandBuilder.")
            End If
            Using adattatore As New SqliteDataAdapter(SelectCommand.crea()), comandi As New SqliteCommandBuilder(adattatore)
                Return adattatore.Update(ds, strTabella)
            End Using
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adattatore As OleDbDataAdapter)
            adattatore.builder = Me
        End Sub
    End Class

End Namespace
