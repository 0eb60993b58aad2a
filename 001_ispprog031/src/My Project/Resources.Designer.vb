Namespace My.Resources

    'Stark typisierte Ressourcenklasse für My Project/Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ispprog0._31.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property isp_logo2_gif() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("isp_logo2_gif"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
