''' <summary>
''' Predicates shaped as Predicate(Of T) callbacks; the portal ones compare each element with a
''' global (gintPortal, gstrPortalIP, gstrPortalName) that must be set before searching.
''' </summary>
Module modSearch

    'filter podaci

    Friend Function FindPortalBy_RedBr(ByVal s As stPortal) As Boolean
        If s.RedBr = gintPortal Then
        Return True
    Else
        Return False
    End If
    End Function

    Friend Function FindPortalByIP(ByVal s As stPortal) As Boolean
        ' Matches only networked portals; And evaluates both comparisons.
        If s.Network = True And s.IP = gstrPortalIP Then
        Return True
    Else
        Return False
    End If
    End Function

    Friend Function FindPortalBy_Name(ByVal s As stPortal) As Boolean
        If s.Name = gstrPortalName Then
        Return True
    Else
        Return False
    End If
    End Function

    Friend Function FindStart(ByVal s As Byte) As Boolean
        ' True only for byte value 33.
        If s = 33 Then
        Return True
    Else
        Return False
    End If
    End Function

End Module
