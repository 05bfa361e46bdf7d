''' <summary>
''' The program's start.
''' </summary>
Public Class AvvioTest
    ''' <summary>
    ''' Runs the real application loop. A 500 ms timer waits until the main window has been shown,
    ''' then checks the title, the root node and the DB folder, and closes the window so that Run
    ''' returns.
    ''' </summary>
    <Fact>
    Public Sub LAvvioMostraLaFinestraPrincipaleConLaRadiceELaCartellaDB()
        If Not InProcesso() Then Exit Sub
        ' The DB folder is removed first, so finding it afterwards proves that startup recreated
        ' it.
        If Directory.Exists(Cartella & "/DB") Then Directory.Delete(Cartella & "/DB", True)
        Dim errore As Exception = Nothing
        Dim bolMostrata As Boolean = False
        Dim controllo As New Timer With {.Interval = 500}
        AddHandler Principale.Shown, Sub() bolMostrata = True
        AddHandler controllo.Tick, Sub()
                                       If Not bolMostrata Then Exit Sub
                                       controllo.Stop()
                                       Try
                                           Dim radice As TreeNode = Principale.albero.Nodes(0)
                                           Assert.Equal("calveTix Evo - documentazione Domestica Evoluzione", Principale.Text)
                                           Assert.Equal("calveTix Evo", radice.Text)
                                           ' Tag "R" marks the root node.
                                           Assert.Equal("R", radice.Tag)
                                           Assert.True(Directory.Exists(Cartella & "/DB"))
                                       Catch ex As Exception
                                           errore = ex
                                       End Try
                                       ' The window is closed whether or not the checks passed, so
                                       ' Run always ends.
                                       Principale.Close()
                                   End Sub
        controllo.Start()
        zalmeVik.My.MyProject.Application.Run({})
        If errore IsNot Nothing Then Throw errore
    End Sub
End Class
