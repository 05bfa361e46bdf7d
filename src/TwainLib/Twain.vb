Option Strict Off

Imports System.Runtime.InteropServices

Namespace TwainLib

    ''' <summary>
    ''' What a window message meant to the TWAIN source; Not when it was not the source's.
    ''' </summary>
    Public Enum TwainCommand
        [Not] = -1
        Null = 0
        TransferReady = 1
        CloseRequest = 2
        CloseOk = 3
        DeviceEvent = 4
    End Enum

    ''' <summary>
    ''' Talks to the TWAIN source manager (twain_32.dll, DSM_Entry): Init opens it for a window and
    ''' takes the default source, Acquire opens and enables the source, PassMessage hands it each
    ''' window message, TransferPictures takes the pages as DIB handles and CloseSrc closes it.
    ''' </summary>
    Public Class Twain
        ''' <summary>
        ''' TWAIN data groups, data argument types, messages and return codes. They are passed as
        ''' the dg, dat and msg arguments of DSM_Entry and compared with its result.
        ''' </summary>
        Private Const DG_CONTROL As Integer = 1
        Private Const DG_IMAGE As Integer = 2
        Private Const DAT_EVENT As Short = 2
        Private Const DAT_IDENTITY As Short = 3
        Private Const DAT_PARENT As Short = 4
        Private Const DAT_PENDINGXFERS As Short = 5
        Private Const DAT_USERINTERFACE As Short = 9
        Private Const DAT_IMAGENATIVEXFER As Short = &H104
        Private Const MSG_GETDEFAULT As Short = 3
        Private Const MSG_XFERREADY As Short = &H101
        Private Const MSG_CLOSEDSREQ As Short = &H102
        Private Const MSG_CLOSEDSOK As Short = &H103
        Private Const MSG_DEVICEEVENT As Short = &H104
        Private Const MSG_OPENDSM As Short = &H301
        Private Const MSG_CLOSEDSM As Short = &H302
        Private Const MSG_OPENDS As Short = &H401
        Private Const MSG_CLOSEDS As Short = &H402
        Private Const MSG_USERSELECT As Short = &H403
        Private Const MSG_DISABLEDS As Short = &H501
        Private Const MSG_ENABLEDS As Short = &H502
        Private Const MSG_PROCESSEVENT As Short = &H601
        Private Const MSG_ENDXFER As Short = &H701
        Private Const TWRC_SUCCESS As Short = 0
        Private Const TWRC_DSEVENT As Short = 4
        Private Const TWRC_NOTDSEVENT As Short = 5
        Private Const TWRC_XFERDONE As Short = 6

        ''' <summary>
        ''' TW_IDENTITY with 2-byte packing; each text field is a 34-byte ANSI buffer held inside
        ''' the structure. It is a class, so ByVal passes a pointer. [In], Out on the imports copies
        ''' back what the source manager writes, such as Id.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2, CharSet:=CharSet.Ansi)> _
        Private Class TwIdentity
            Public Id As Integer
            Public MajorNum As Short
            Public MinorNum As Short
            Public Language As Short
            Public Country As Short
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> Public Info As String
            Public ProtocolMajor As Short
            Public ProtocolMinor As Short
            Public SupportedGroups As Integer
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> Public Manufacturer As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> Public ProductFamily As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=34)> Public ProductName As String
        End Class

        ''' <summary>
        ''' ShowUI and ModalUI are TWAIN booleans held in 16 bits. ParentHand is the window that
        ''' owns the source's dialog.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)> _
        Private Structure TwUserInterface
            Public ShowUI As Short
            Public ModalUI As Short
            Public ParentHand As IntPtr
        End Structure

        ''' <summary>
        ''' EventPtr points to the Windows message built by PassMessage. The source fills Message
        ''' with what it asks the application to do.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)> _
        Private Structure TwEvent
            Public EventPtr As IntPtr
            Public Message As Short
        End Structure

        ''' <summary>
        ''' After MSG_ENDXFER, Count holds the number of pages still waiting. TransferPictures stops
        ''' when it reaches 0.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=2)> _
        Private Structure TwPendingXfers
            Public Count As Short
            Public EOJ As Integer
        End Structure

        ''' <summary>
        ''' Same order as the first four fields of the Windows MSG structure.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, Pack:=4)> _
        Private Structure WinMsg
            Public hwnd As IntPtr
            Public message As Integer
            Public wParam As IntPtr
            Public lParam As IntPtr
        End Structure

        ''' <summary>
        ''' Every import is the same DSM_Entry export, each declared with a different type for its
        ''' last argument. This lets one function take a window handle, an identity, a
        ''' user-interface block, an event, a pending-transfer count or a bitmap handle.
        ''' </summary>
        <DllImport("twain_32.dll", EntryPoint:="DSM_Entry")> _
        Private Shared Function DSMparent(<[In], Out> ByVal origin As TwIdentity, ByVal zeroptr As IntPtr, ByVal dg As Integer, ByVal dat As Short, ByVal msg As Short, ByRef hwnd As IntPtr) As Short
        End Function

        <DllImport("twain_32.dll", EntryPoint:="DSM_Entry")> _
        Private Shared Function DSMident(<[In], Out> ByVal origin As TwIdentity, ByVal zeroptr As IntPtr, ByVal dg As Integer, ByVal dat As Short, ByVal msg As Short, <[In], Out> ByVal idds As TwIdentity) As Short
        End Function

        <DllImport("twain_32.dll", EntryPoint:="DSM_Entry")> _
        Private Shared Function DSuserif(<[In], Out> ByVal origin As TwIdentity, <[In], Out> ByVal dest As TwIdentity, ByVal dg As Integer, ByVal dat As Short, ByVal msg As Short, ByRef guif As TwUserInterface) As Short
        End Function

        <DllImport("twain_32.dll", EntryPoint:="DSM_Entry")> _
        Private Shared Function DSevent(<[In], Out> ByVal origin As TwIdentity, <[In], Out> ByVal dest As TwIdentity, ByVal dg As Integer, ByVal dat As Short, ByVal msg As Short, ByRef evt As TwEvent) As Short
        End Function

        <DllImport("twain_32.dll", EntryPoint:="DSM_Entry")> _
        Private Shared Function DSpxfer(<[In], Out> ByVal origin As TwIdentity, <[In], Out> ByVal dest As TwIdentity, ByVal dg As Integer, ByVal dat As Short, ByVal msg As Short, ByRef pxfr As TwPendingXfers) As Short
        End Function

        <DllImport("twain_32.dll", EntryPoint:="DSM_Entry")> _
        Private Shared Function DSixfer(<[In], Out> ByVal origin As TwIdentity, <[In], Out> ByVal dest As TwIdentity, ByVal dg As Integer, ByVal dat As Short, ByVal msg As Short, ByRef hbitmap As IntPtr) As Short
        End Function

        ''' <summary>
        ''' The source manager assigns appid.Id on MSG_OPENDSM, and Finish sets it back to 0, so the
        ''' code reads Id 0 as "manager not open". srcds.Id is tested the same way to mean "a source
        ''' is known".
        ''' </summary>
        Private appid As New TwIdentity
        Private srcds As New TwIdentity
        ''' <summary>
        ''' Window handle given to Init. Select and Acquire reuse it when they reopen the manager.
        ''' </summary>
        Private hwnd As IntPtr

        Public Sub New()
            appid.MajorNum = 1
            appid.MinorNum = 0
            appid.Info = Application.ProductVersion
            appid.ProtocolMajor = TwProtocol.Major
            appid.ProtocolMinor = TwProtocol.Minor
            ' Both groups together: 1 Or 2 gives 3.
            appid.SupportedGroups = DG_IMAGE Or DG_CONTROL
            appid.Manufacturer = Application.CompanyName
            appid.ProductFamily = Application.ProductName
            appid.ProductName = Application.ProductName
        End Sub

        ''' <summary>
        ''' Opens the source manager for the window and takes its default source.
        ''' </summary>
        Public Sub Init(ByVal hwndp As IntPtr)
            ' Finish first closes any source and manager already open. If GETDEFAULT then fails,
            ' the manager just opened is closed again.
            Finish()
            hwnd = hwndp
            If DSMparent(appid, IntPtr.Zero, DG_CONTROL, DAT_PARENT, MSG_OPENDSM, hwnd) = TWRC_SUCCESS Then
                If DSMident(appid, IntPtr.Zero, DG_CONTROL, DAT_IDENTITY, MSG_GETDEFAULT, srcds) <> TWRC_SUCCESS Then
                    DSMparent(appid, IntPtr.Zero, DG_CONTROL, DAT_PARENT, MSG_CLOSEDSM, hwnd)
                End If
            End If
        End Sub

        Public Sub [Select]()
            ' Closes any open source first. The selection dialog writes the chosen source into
            ' srcds, and its result is not checked.
            CloseSrc()
            If appid.Id = 0 Then
                Init(hwnd)
                If appid.Id = 0 Then Exit Sub
            End If
            DSMident(appid, IntPtr.Zero, DG_CONTROL, DAT_IDENTITY, MSG_USERSELECT, srcds)
        End Sub

        ''' <summary>
        ''' Opens and enables the source; the pages come later, announced through PassMessage.
        ''' </summary>
        Public Sub Acquire()
            ' Opens the manager on demand with the stored window handle. If that fails too,
            ' Acquire returns without doing anything.
            CloseSrc()
            If appid.Id = 0 Then
                Init(hwnd)
                If appid.Id = 0 Then Exit Sub
            End If
            If DSMident(appid, IntPtr.Zero, DG_CONTROL, DAT_IDENTITY, MSG_OPENDS, srcds) <> TWRC_SUCCESS Then Exit Sub
            ' ShowUI 1 shows the source's own dialog and ModalUI 1 makes it modal. If enabling
            ' fails, the source just opened is closed at once.
            Dim guif As New TwUserInterface With {.ShowUI = 1, .ModalUI = 1, .ParentHand = hwnd}
            If DSuserif(appid, srcds, DG_CONTROL, DAT_USERINTERFACE, MSG_ENABLEDS, guif) <> TWRC_SUCCESS Then
                CloseSrc()
            End If
        End Sub

        ''' <summary>
        ''' Every page of one transfer, as DIB handles; the caller frees them.
        ''' </summary>
        Public Function TransferPictures() As ArrayList
            Dim pics As New ArrayList
            Dim pxfr As New TwPendingXfers
            Dim hbitmap As IntPtr
            ' With no known source the list comes back empty.
            If srcds.Id = 0 Then Return pics
            Do
                hbitmap = IntPtr.Zero
                ' Each pass takes one page as a native DIB handle. Any result other than
                ' TWRC_XFERDONE closes the source and returns the pages already taken, which may
                ' be none.
                If DSixfer(appid, srcds, DG_IMAGE, DAT_IMAGENATIVEXFER, 1, hbitmap) <> TWRC_XFERDONE Then
                    CloseSrc()
                    Return pics
                End If
                pics.Add(hbitmap)
                ' MSG_ENDXFER ends the current page and sets pxfr.Count to the number of pages
                ' left. With three pages waiting, Count goes 2, 1, 0 and the loop yields three
                ' handles. Any Count other than 0, including a negative one, keeps the loop going.
                DSpxfer(appid, srcds, DG_CONTROL, DAT_PENDINGXFERS, MSG_ENDXFER, pxfr)
            Loop While pxfr.Count <> 0
            Return pics
        End Function

        Public Function PassMessage(ByRef m As Message) As TwainCommand
            If srcds.Id = 0 Then Return TwainCommand.Not
            Dim winmsg As New WinMsg With {.hwnd = m.HWnd, .message = m.Msg, .wParam = m.WParam, .lParam = m.LParam}
            Dim evt As New TwEvent
            Dim rc As Short
            ' Unmanaged copy of the message for the source. It is freed in the Finally block
            ' whatever DSevent does.
            evt.EventPtr = Marshal.AllocHGlobal(Marshal.SizeOf(winmsg))
            Try
                Marshal.StructureToPtr(winmsg, evt.EventPtr, False)
                rc = DSevent(appid, srcds, DG_CONTROL, DAT_EVENT, MSG_PROCESSEVENT, evt)
            Finally
                Marshal.FreeHGlobal(evt.EventPtr)
            End Try
            ' TWRC_NOTDSEVENT means the message was not the source's, and the caller handles it as
            ' usual. Any other result means the source took it, and evt.Message says what it asks
            ' for.
            If rc = TWRC_NOTDSEVENT Then Return TwainCommand.Not
            Select Case evt.Message
                Case MSG_XFERREADY : Return TwainCommand.TransferReady
                Case MSG_CLOSEDSREQ : Return TwainCommand.CloseRequest
                Case MSG_CLOSEDSOK : Return TwainCommand.CloseOk
                Case MSG_DEVICEEVENT : Return TwainCommand.DeviceEvent
            End Select
            ' Any other evt.Message comes back as Null.
            Return TwainCommand.Null
        End Function

        Public Sub CloseSrc()
            If srcds.Id <> 0 Then
                Dim guif As New TwUserInterface
                ' The source is disabled before it is closed, the order TWAIN expects for an
                ' enabled source. Both results are ignored.
                DSuserif(appid, srcds, DG_CONTROL, DAT_USERINTERFACE, MSG_DISABLEDS, guif)
                DSMident(appid, IntPtr.Zero, DG_CONTROL, DAT_IDENTITY, MSG_CLOSEDS, srcds)
            End If
        End Sub

        Private Sub Finish()
            CloseSrc()
            ' The manager is closed only if it was opened. Id 0 then makes the next Select or
            ' Acquire call Init again.
            If appid.Id <> 0 Then DSMparent(appid, IntPtr.Zero, DG_CONTROL, DAT_PARENT, MSG_CLOSEDSM, hwnd)
            appid.Id = 0
        End Sub
    End Class

End Namespace
