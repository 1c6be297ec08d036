Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("SytaRel_Monitor.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property led_green() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("led_green"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property led_red() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("led_red"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property led_yellow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("led_yellow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property led_white() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("led_white"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
