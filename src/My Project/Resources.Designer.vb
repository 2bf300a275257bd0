Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("JK_DBF_WFMAG.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Grad_pomaranczowy() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Grad_pomaranczowy"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Grad_niebieski_Jasny2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Grad_niebieski_Jasny2"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Grad_czerwony() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Grad_czerwony"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
