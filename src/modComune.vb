Module modComune
    ''' <summary>
    ''' Counter that gives every tree node a unique Name; the tree search finds nodes by Name.
    ''' </summary>
    Public intContaNomi As Integer = 0

    ''' <summary>
    ''' Demo edition: the limits on databases, folders and documents apply while this is True.
    ''' </summary>
    Public bolDemo As Boolean = True

    ''' <summary>
    ''' Set when the hardware key is missing; tempo_Tick then shows frmKeyHW and ends.
    ''' </summary>
    Public showChiaveMancante As Boolean = False
End Module
