' Stand-in for the ADODB COM library (no COM under Mono) over the Jet stand-in of Jet.vb: only the
' members that the program calls.
Namespace ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
    End Enum

    Public Class Connection
        Friend conn As SqliteConnection
        Public Property ConnectionString As String = ""

        Public Sub Open()
            conn = Jet.apri(ConnectionString)
        End Sub

        ''' <summary>
        ''' This is a plain Sub here, while ADO's Connection.Execute returns a Recordset.
        ''' </summary>
        Public Sub Execute(ByVal strSql As String)
            Jet.esegui(conn, strSql, Nothing)
        End Sub

        Public Sub Close()
            If conn IsNot Nothing Then conn.Dispose()
            conn = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' A client-side recordset: Open reads every row, the first one is current, and AddNew plus
    ''' Update insert one row.
    ''' </summary>
    Public Class Recordset
        Private adattatore As SqliteDataAdapter
        Private tabella As DataTable
        Private riga As DataRow
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        ''' <summary>
        ''' The cursor type and lock arguments, like CursorLocation, are ignored, and every row is
        ''' read into a DataTable at once.
        ''' </summary>
        Public Sub Open(ByVal strSql As String, ByVal conn As Connection, ByVal tipo As CursorTypeEnum, ByVal blocco As LockTypeEnum)
            adattatore = New SqliteDataAdapter(Jet.comando(conn.conn, strSql, Nothing))
            adattatore.MissingSchemaAction = MissingSchemaAction.AddWithKey
            tabella = New DataTable
            adattatore.Fill(tabella)
            riga = If(tabella.Rows.Count > 0, tabella.Rows(0), Nothing)
        End Sub

        ''' <summary>
        ''' Always gives the number of rows read, whereas ADO gives -1 for a forward-only cursor.
        ''' </summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return tabella.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal campo As Object) As Field
            Get
                Return New Field(riga, campo)
            End Get
        End Property

        Public Sub AddNew()
            riga = tabella.NewRow()
        End Sub

        Public Sub Update()
            If riga.RowState = DataRowState.Detached Then tabella.Rows.Add(riga)
            Using comandi As New SqliteCommandBuilder(adattatore)
                adattatore.Update(tabella)
            End Using
        End Sub

        Public Sub Close()
            adattatore.Dispose()
            tabella = Nothing
            riga = Nothing
        End Sub
    End Class

    Public Class Field
        Private ReadOnly riga As DataRow
        Private ReadOnly campo As Object

        Friend Sub New(ByVal riga As DataRow, ByVal campo As Object)
            Me.riga = riga
            Me.campo = campo
        End Sub

        Public Property Value As Object
            Get
                Return riga(campo)
            End Get
            Set(ByVal valore As Object)
                riga(campo) = valore
            End Set
        End Property
    End Class

End Namespace
