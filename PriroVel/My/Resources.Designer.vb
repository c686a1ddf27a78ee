Namespace My.Resources

    ''' <summary>The images and icons of the tray menu (blank placeholders), from My\Resources.resx.</summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("PriroVel.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Exit16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Exit16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Folder16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Folder16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Log16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Log16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Play16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Play16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Restart16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Restart16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ServerAlt() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ServerAlt", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ServerAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ServerAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ServiceAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ServiceAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Settings16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Settings16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SettingsAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SettingsAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Stop16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stop16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WriteNote16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WriteNote16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WriteNoteAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WriteNoteAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
