Imports System.Runtime.InteropServices

''' <summary>
''' Simple MAPI (MAPI32.DLL): the address book's dialog, recipients, one or more attachments and
''' the send through the mail client. The recipients and attachments wait here until Send or Reset.
''' </summary>
Public Class Mapi
    ''' <summary>
    ''' Recipient classes for MapiRecipDesc.RecipClass, chosen by AddRecip. Both MAPIAddress and
    ''' MAPISendMail pass MAPI_LOGON_UI with a zero session handle, so the mail client may show its
    ''' own logon dialog.
    ''' </summary>
    Private Const MAPI_TO As Integer = 1
    Private Const MAPI_CC As Integer = 2
    Private Const MAPI_BCC As Integer = 3
    Private Const MAPI_LOGON_UI As Integer = 1

    ''' <summary>
    ''' This is a class rather than a structure, so passing it ByVal to MAPISendMail marshals a
    ''' pointer to the message. LayoutKind.Sequential copies the fields in the order written, so
    ''' they must keep the order and types of the native MapiMessage.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Class MapiMessage
        Public Reserved As Integer
        Public Subject As String
        Public NoteText As String
        Public MessageType As String
        Public DateReceived As String
        Public ConversationID As String
        Public Flags As Integer
        Public Originator As IntPtr
        Public RecipCount As Integer
        Public Recips As IntPtr
        Public FileCount As Integer
        Public Files As IntPtr
    End Class

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Structure MapiRecipDesc
        Public Reserved As Integer
        Public RecipClass As Integer
        Public Name As String
        Public Address As String
        Public EIDSize As Integer
        Public EntryID As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Structure MapiFileDesc
        Public Reserved As Integer
        Public Flags As Integer
        Public Position As Integer
        Public PathName As String
        Public FileName As String
        Public FileType As IntPtr
    End Structure

    <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)> _
    Private Shared Function MAPISendMail(ByVal sess As IntPtr, ByVal hwnd As IntPtr, ByVal message As MapiMessage, ByVal flg As Integer, ByVal rsv As Integer) As Integer
    End Function

    <DllImport("MAPI32.DLL", CharSet:=CharSet.Ansi)> _
    Private Shared Function MAPIAddress(ByVal sess As IntPtr, ByVal hwnd As IntPtr, ByVal caption As String, ByVal editfld As Integer, ByVal labels As String, ByVal recipcount As Integer, ByVal ptrrecips As IntPtr, ByVal flg As Integer, ByVal rsv As Integer, ByRef newrecipcount As Integer, ByRef ptrnewrecips As IntPtr) As Integer
    End Function

    <DllImport("MAPI32.DLL")> _
    Private Shared Function MAPIFreeBuffer(ByVal pv As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Indexed by the Simple MAPI result code kept in lastError. Entry 0 is success and entry 1 is
    ''' the user's cancel, and the table runs to index 26. sError gives the bare number for any code
    ''' outside 0 to 26.
    ''' </summary>
    Private Shared ReadOnly strErrori() As String = {"OK", "Operazione annullata dall'utente", "Errore generico", _
        "Accesso al client di posta fallito", "Disco pieno", "Memoria insufficiente", "Accesso negato", "", _
        "Troppe sessioni aperte", "Troppi allegati", "Troppi destinatari", "Allegato non trovato", _
        "Impossibile aprire l'allegato", "Impossibile scrivere l'allegato", "Destinatario sconosciuto", _
        "Tipo di destinatario non valido", "Nessun messaggio", "Messaggio non valido", "Testo troppo lungo", _
        "Sessione non valida", "Tipo non supportato", "Destinatario ambiguo", "Messaggio in uso", _
        "Errore di rete", "Campi di modifica non validi", "Destinatari non validi", "Operazione non supportata"}

    Private lastError As Integer = 0
    ''' <summary>
    ''' Send reads both lists but does not empty them. A second Send therefore repeats the same
    ''' recipients and files until Reset is called.
    ''' </summary>
    Private recipienti As New List(Of MapiRecipDesc)
    Private allegati As New List(Of MapiFileDesc)

    ''' <summary>
    ''' The address book's dialog with one field; strLabel Nothing is the main recipient, "CC" or
    ''' "BCC" the copies. False when nothing was picked.
    ''' </summary>
    Public Function SingleAddress(ByVal strLabel As String, ByRef strName As String, ByRef strAddress As String) As Boolean
        Dim intNuovi As Integer = 0
        Dim ptrNuovi As IntPtr = IntPtr.Zero
        ' Opens the dialog with one edit field (editfld 1), labelled by strLabel, and with no
        ' preset recipients. Simple MAPI allocates the recipients chosen and returns their count
        ' and their pointer through the last two ByRef arguments.
        lastError = MAPIAddress(IntPtr.Zero, IntPtr.Zero, "Seleziona il destinatario", 1, strLabel, 0, IntPtr.Zero, MAPI_LOGON_UI, 0, intNuovi, ptrNuovi)
        If lastError <> 0 Or intNuovi = 0 Then Return False
        ' Only the first recipient chosen is read. The buffer belongs to Simple MAPI, so Name and
        ' Address are copied into managed strings before MAPIFreeBuffer releases it.
        Dim recip As MapiRecipDesc = CType(Marshal.PtrToStructure(ptrNuovi, GetType(MapiRecipDesc)), MapiRecipDesc)
        strName = recip.Name
        strAddress = recip.Address
        MAPIFreeBuffer(ptrNuovi)
        Return True
    End Function

    ''' <summary>
    ''' A recipient by display name, resolved by the mail client at Send when strAddress is Nothing.
    ''' </summary>
    Public Sub AddRecip(ByVal strName As String, ByVal strAddress As String, ByVal bolCC As Boolean, ByVal bolBCC As Boolean)
        ' bolCC wins when both flags are True; with both False the recipient goes in To. A Nothing
        ' address is marshalled as a null pointer.
        recipienti.Add(New MapiRecipDesc With {.Name = strName, .Address = strAddress, _
                       .RecipClass = If(bolCC, MAPI_CC, If(bolBCC, MAPI_BCC, MAPI_TO))})
    End Sub

    Public Sub Attach(ByVal strPath As String)
        ' Position -1 keeps the attachment out of the body text. FileName is the last part of the
        ' path, so "C:\Doc\a.pdf" is shown as "a.pdf".
        allegati.Add(New MapiFileDesc With {.Position = -1, .PathName = strPath, .FileName = IO.Path.GetFileName(strPath)})
    End Sub

    Public Function Send(ByVal strSubject As String, ByVal strBody As String) As Boolean
        Dim msg As New MapiMessage With {.Subject = strSubject, .NoteText = strBody}
        msg.RecipCount = recipienti.Count
        ' With no recipients, comeArray returns IntPtr.Zero and RecipCount is 0.
        msg.Recips = comeArray(recipienti)
        msg.FileCount = allegati.Count
        msg.Files = comeArray(allegati)
        Try
            lastError = MAPISendMail(IntPtr.Zero, IntPtr.Zero, msg, MAPI_LOGON_UI, 0)
        Finally
            ' Runs even if the call throws, for instance when MAPI32.DLL cannot be loaded. The
            ' counts match those used by comeArray because the lists do not change in between.
            liberaArray(Of MapiRecipDesc)(msg.Recips, recipienti.Count)
            liberaArray(Of MapiFileDesc)(msg.Files, allegati.Count)
        End Try
        Return lastError = 0
    End Function

    Public Sub Reset()
        recipienti.Clear()
        allegati.Clear()
        lastError = 0
    End Sub

    ''' <summary>
    ''' The text of the last Simple MAPI result.
    ''' </summary>
    Public Function sError() As String
        ' A code outside the table, including a negative one, becomes "Errore MAPI " plus the
        ' number; for example, 30 gives "Errore MAPI 30".
        If lastError >= 0 And lastError < strErrori.Length Then Return strErrori(lastError)
        Return "Errore MAPI " & lastError
    End Function

    Private Shared Function comeArray(Of T)(ByVal elementi As List(Of T)) As IntPtr
        If elementi.Count = 0 Then Return IntPtr.Zero
        ' Lays the items end to end in one HGlobal block. In a 32-bit process a MapiRecipDesc
        ' takes 24 bytes, so the third recipient is written at offset 48.
        Dim intMisura As Integer = Marshal.SizeOf(GetType(T))
        Dim ptr As IntPtr = Marshal.AllocHGlobal(intMisura * elementi.Count)
        For i As Integer = 0 To elementi.Count - 1
            ' fDeleteOld is False because the block is freshly allocated. Each string field gets
            ' its own unmanaged ANSI copy, which liberaArray has to release.
            Marshal.StructureToPtr(elementi(i), New IntPtr(ptr.ToInt64() + i * intMisura), False)
        Next
        Return ptr
    End Function

    Private Shared Sub liberaArray(Of T)(ByVal ptr As IntPtr, ByVal intNumero As Integer)
        If ptr = IntPtr.Zero Then Exit Sub
        Dim intMisura As Integer = Marshal.SizeOf(GetType(T))
        For i As Integer = 0 To intNumero - 1
            ' DestroyStructure frees the strings that StructureToPtr allocated for each element
            ' before the block itself is freed. intNumero has to equal the count used by
            ' comeArray.
            Marshal.DestroyStructure(New IntPtr(ptr.ToInt64() + i * intMisura), GetType(T))
        Next
        Marshal.FreeHGlobal(ptr)
    End Sub
End Class
