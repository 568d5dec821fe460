Namespace My.Resources

    ' The string resources of My\Resources.resx.
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' Created on first access with this assembly's "Valralix_Server.Resources". Later
                ' calls reuse the same instance.
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Valralix_Server.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

    End Module

End Namespace
