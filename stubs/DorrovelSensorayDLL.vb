' Stand-in for the maker's Sensoray wrapper DLL, which can't be had here. ZenleVio only creates
' CameraClass (on a 32-bit OS) and calls none of its members; the board itself is driven through
' the mid2250 declarations.
Namespace DorrovelSensorayDLL
    Public Class CameraClass
    End Class
End Namespace
