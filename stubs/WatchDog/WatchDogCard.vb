' Stands in for the PC watchdog card that the server reaches through CreateObject("WatchDog.Card"):
' 30 = restart the PC unless told again within 30 minutes, 255 = off. Compiled into the server.
' Here the card only keeps what it was last told and when.
<System.Runtime.InteropServices.ProgId("WatchDog.Card")>
Public Class WatchDogCard

    Public Shared LastValue As Integer = -1
    Public Shared LastTime As Date

    Public Sub SetTimer(ByVal intValue As Integer)
        LastValue = intValue
        LastTime = Now
    End Sub

End Class
