Namespace My.Resources

    ''' <summary>
    ''' The images of My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DalreNor.TalvaZa.Server.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Generic_Device() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Generic_Device"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EmptyDrive() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EmptyDrive"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_medium_up() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_medium_up"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_medium_down() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_medium_down"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_medium_left() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_medium_left"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property refresh_backwards() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("refresh_backwards"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property user() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("user"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
