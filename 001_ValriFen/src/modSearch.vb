''' <summary>
''' Each function tests one list element against a shared value in modVarijabliClient, such as
''' gintPortal, gstrPortalIP or gintUser, so that global must be set before the predicate is used.
''' </summary>
Module modSearch

    '*****************************************************************
    'Search predikati kojima FindIndex locira objekat u listi, na osnovu propozicija
    '*****************************************************************

    Friend Function FindPortalBy_RedBr(ByVal s As modVarijabliClient.stPortal) As Boolean

        If s.RedBr = modVarijabliClient.gintPortal Then Return True Else Return False
    End Function

    Friend Function FindPortalByIP(ByVal s As modVarijabliClient.stPortal) As Boolean

        ' A portal matches only when Network is True and its IP equals gstrPortalIP.
        If s.Network = True And s.IP = modVarijabliClient.gstrPortalIP Then Return True Else Return False

    End Function
    Friend Function FindStart(ByVal s As Byte) As Boolean
        ' True only for the byte value 33.
        If s = 33 Then Return True Else Return False
    End Function

    Friend Function FindUser_By_RedBr(ByVal s As Integer) As Boolean
        ' Compares the element directly with gintUser.
        If s = modVarijabliClient.gintUser Then
            Return True
        Else
            Return False
        End If
    End Function
    
End Module
