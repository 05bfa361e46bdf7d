' Stand-in for the ADOX COM library (no COM under Mono) over the Jet stand-in of Jet.vb: Catalog
' creates the .dod file and appends tables to it. Only the members that the program calls.
Namespace ADOX

    Public Enum DataTypeEnum
        adInteger = 3
        adDate = 7
        adVarWChar = 202
        adLongVarBinary = 205
    End Enum

    Public Class Catalog
        Public Property ActiveConnection As Object
        Public ReadOnly Property Tables As Tables

        Public Sub New()
            Tables = New Tables(Me)
        End Sub

        ''' <summary>
        ''' Creates the database file; as with Jet, an existing file is refused.
        ''' </summary>
        Public Function Create(ByVal strConn As String) As Object
            If IO.File.Exists(Jet.percorso(strConn)) Then
                Throw New IO.IOException("Il database esiste già.")
            End If
            Dim conn As New ADODB.Connection With {.ConnectionString = strConn}
            conn.conn = Jet.apri(strConn, True)
            ActiveConnection = conn
            Return conn
        End Function
    End Class

    Public Class Tables
        Private ReadOnly catalogo As Catalog

        Friend Sub New(ByVal catalogo As Catalog)
            Me.catalogo = catalogo
        End Sub

        ''' <summary>
        ''' CREATE TABLE from the appended columns: AutoIncrement makes the integer key, a column
        ''' is NOT NULL unless its Nullable property is True, and a text column keeps its length and,
        ''' as with Jet, refuses a zero-length string unless "Jet OLEDB:Allow Zero Length" is True.
        ''' </summary>
        Public Sub Append(ByVal tabella As Table)
            Dim colonne As New List(Of String)
            For Each c As Column In tabella.Columns.lista
                Dim strDef As String = c.Name
                If c.proprieta("AutoIncrement") = True Then
                    strDef &= " INTEGER PRIMARY KEY AUTOINCREMENT"
                Else
                    Select Case c.Type
                        Case DataTypeEnum.adInteger : strDef &= " INTEGER"
                        Case DataTypeEnum.adDate : strDef &= " DATETIME"
                        Case DataTypeEnum.adVarWChar : strDef &= " NVARCHAR(" & c.DefinedSize & ") CHECK (length(" & c.Name & ") <= " & c.DefinedSize & ")"
                        Case DataTypeEnum.adLongVarBinary : strDef &= " BLOB"
                    End Select
                    If Not c.proprieta("Nullable") = True Then strDef &= " NOT NULL"
                    If c.Type = DataTypeEnum.adVarWChar AndAlso Not c.proprieta("Jet OLEDB:Allow Zero Length") = True Then strDef &= " CHECK (" & c.Name & " <> '')"
                End If
                colonne.Add(strDef)
            Next
            CType(catalogo.ActiveConnection, ADODB.Connection).Execute("CREATE TABLE " & tabella.Name & " (" & String.Join(", ", colonne) & ")")
        End Sub
    End Class

    Public Class Table
        Public Property Name As String
        Public Property ParentCatalog As Catalog
        Public ReadOnly Property Columns As New Columns
    End Class

    Public Class Columns
        Friend ReadOnly lista As New List(Of Column)

        Public Sub Append(ByVal strNome As String, ByVal tipo As DataTypeEnum, ByVal intMisura As Integer)
            lista.Add(New Column With {.Name = strNome, .Type = tipo, .DefinedSize = intMisura})
        End Sub

        Default Public ReadOnly Property Item(ByVal strNome As String) As Column
            Get
                Return lista.Find(Function(c) c.Name = strNome)
            End Get
        End Property
    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property DefinedSize As Integer
        Public ReadOnly Property Properties As New Properties

        Friend Function proprieta(ByVal strNome As String) As Object
            Return If(Properties(strNome).Value, False)
        End Function
    End Class

    Public Class Properties
        Private ReadOnly elenco As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal strNome As String) As [Property]
            Get
                If Not elenco.ContainsKey(strNome) Then elenco(strNome) = New [Property]
                Return elenco(strNome)
            End Get
        End Property
    End Class

    Public Class [Property]
        Public Property Value As Object
    End Class

End Namespace
