Namespace My.Resources

    ''' <summary>
    ''' The project's images, read from Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Install.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property wiz_back() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("wiz_back"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hdrbar_back() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hdrbar_back"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property navbar_back() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("navbar_back"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property startup_logo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("startup_logo"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
