' Stand-in for the driver of the Rockey4ND USB security key, a device that this machine does not
' have. It holds no key: every call answers that no key was found, so the program's key check
' never passes.
Public Class Rockey4ND

    ''' <summary>The non-zero code that every call returns: no key was found.</summary>
    Private Const NoKeyFound As UShort = 3

    Public Function Rockey(ByVal functionCode As Integer, ByRef handle As UShort, ByRef lp1 As UInteger, ByRef lp2 As UInteger, ByRef p1 As UShort, ByRef p2 As UShort, ByRef p3 As UShort, ByRef p4 As UShort, ByVal buffer() As Byte) As UShort
        Return NoKeyFound
    End Function
End Class
