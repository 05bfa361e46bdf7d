' Stand-in for the Jet engine (Microsoft.Jet.OLEDB.4.0), which Mono lacks: every .dod file is one
' SQLite database opened through Mono.Data.Sqlite, and the Jet SQL that the program sends is run
' for real after translating the parts SQLite does not know.
Imports System.IO
Imports System.Text.RegularExpressions

Friend Module Jet

    ''' <summary>
    ''' The file named by "Data Source" in a Jet connection string, with its backslashes turned into
    ''' slashes, e.g. "PROVIDER=...;Data Source = C:\app\DB\Casa.dod".
    ''' </summary>
    Function percorso(ByVal strConn As String) As String
        For Each strParte As String In strConn.Split(";"c)
            Dim intUguale As Integer = strParte.IndexOf("="c)
            If intUguale > 0 AndAlso strParte.Substring(0, intUguale).Trim.ToUpper = "DATA SOURCE" Then
                Return strParte.Substring(intUguale + 1).Trim.Replace("\", "/")
            End If
        Next
        Throw New ArgumentException("Data Source mancante nella stringa di connessione")
    End Function

    ''' <summary>
    ''' Opens the database of a Jet connection string. As with Jet, a missing file is an error,
    ''' unless bolCrea asks for a new one.
    ''' </summary>
    Function apri(ByVal strConn As String, Optional ByVal bolCrea As Boolean = False) As SqliteConnection
        Dim strFile As String = percorso(strConn)
        If Not bolCrea And Not File.Exists(strFile) Then
            Throw New FileNotFoundException("Impossibile trovare il file '" & strFile & "'.", strFile)
        End If
        Dim conn As New SqliteConnection("Data Source=" & strFile & ";Version=3")
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Jet's isnull(x) becomes SQLite's (x IS NULL); iif is SQLite's own.
    ''' </summary>
    Function traduci(ByVal strSql As String) As String
        Return Regex.Replace(strSql, "\bisnull\s*\(([^()]*)\)", "(($1) IS NULL)", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' A command over the connection, with the values bound by position as Jet binds its ? marks.
    ''' </summary>
    Function comando(ByVal conn As SqliteConnection, ByVal strSql As String, ByVal valori As IEnumerable(Of Object)) As SqliteCommand
        Dim cmd As New SqliteCommand(traduci(strSql), conn)
        If valori IsNot Nothing Then
            For Each valore As Object In valori
                cmd.Parameters.Add(New SqliteParameter With {.Value = valore})
            Next
        End If
        Return cmd
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows. Jet's "INSERT INTO t (...) IN 'file' SELECT ..."
    ''' writes into another database file: here that file is attached for the statement.
    ''' </summary>
    Function esegui(ByVal conn As SqliteConnection, ByVal strSql As String, ByVal valori As IEnumerable(Of Object)) As Integer
        Dim m As Match = Regex.Match(strSql, "^\s*insert\s+into\s+(\w+)\s*(\([^)]*\))\s+in\s+'((?:[^']|'')*)'\s+(select\s.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then
            Using cmd As SqliteCommand = comando(conn, strSql, valori)
                Return cmd.ExecuteNonQuery()
            End Using
        End If
        Dim strFile As String = m.Groups(3).Value.Replace("''", "'").Replace("\", "/")
        If Not File.Exists(strFile) Then
            Throw New FileNotFoundException("Impossibile trovare il file '" & strFile & "'.", strFile)
        End If
        ' The connection's own file is written as it is: SQLite cannot read a file and write it
        ' through a second attachment in one statement.
        Dim bolStesso As Boolean = Path.GetFullPath(strFile) = Path.GetFullPath(percorso(conn.ConnectionString))
        If Not bolStesso Then
            Using cmd As SqliteCommand = comando(conn, "ATTACH DATABASE ? AS dbin", {strFile})
                cmd.ExecuteNonQuery()
            End Using
        End If
        Try
            Using cmd As SqliteCommand = comando(conn, "INSERT INTO " & If(bolStesso, "", "dbin.") & m.Groups(1).Value & " " & m.Groups(2).Value & " " & m.Groups(4).Value, valori)
                Return cmd.ExecuteNonQuery()
            End Using
        Finally
            If Not bolStesso Then
                Using cmd As SqliteCommand = comando(conn, "DETACH DATABASE dbin", Nothing)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End Try
    End Function

End Module
