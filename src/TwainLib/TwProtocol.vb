' Exposes a protocol version as two constants: major 1, minor 9.
Option Strict Off

Namespace TwainLib
Public Class TwProtocol
    Public Const Major As Short = 1
    Public Const Minor As Short = 9
End Class
End Namespace
