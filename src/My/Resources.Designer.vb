Namespace My.Resources

    ''' <summary>
    ''' The project's own resources, read from My\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ObroLix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property icoOffLine() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icoOffLine"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icoOnLine() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icoOnLine"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
