Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The tray icons (My\Resources.resx): connected, new spot and offline.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Hamalert_Cluster.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property hamalertgreen() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("hamalertgreen"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property hamalertred() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("hamalertred"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property hamalertoffline() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("hamalertoffline"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
