' Stand-in for the JRO COM library (no COM under Mono) over the Jet stand-in of Jet.vb.
Namespace JRO

    Public Class JetEngine
        ''' <summary>
        ''' Writes a compacted copy of the source database into a new file, as Jet does; the
        ''' destination must not exist yet.
        ''' </summary>
        Public Sub CompactDatabase(ByVal strSorgente As String, ByVal strDestinazione As String)
            Dim strFile As String = Jet.percorso(strDestinazione)
            If IO.File.Exists(strFile) Then Throw New IO.IOException("Il database esiste già.")
            Using conn As SqliteConnection = Jet.apri(strSorgente), cmd As SqliteCommand = Jet.comando(conn, "VACUUM INTO ?", {strFile})
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

End Namespace
