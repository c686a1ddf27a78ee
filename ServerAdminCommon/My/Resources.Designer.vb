Namespace My.Resources

    ''' <summary>The images and icons of the admin forms (blank placeholders), from My\Resources.resx.</summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("ServerAdminCommon.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property Check16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Check16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClockAdd16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClockAdd16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClockDelete16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClockDelete16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClockSchedule() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ClockSchedule", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ClockSchedule16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClockSchedule16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Close16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Close16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CloseBlue16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CloseBlue16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CorrectAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CorrectAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Doc() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Doc", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Doc16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Doc16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocCopy16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocCopy16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocDel16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocDel16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EBLogo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EBLogo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Exit16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Exit16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FloppyDisk16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FloppyDisk16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Folder16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Folder16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Grid16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Grid16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GridExprot16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GridExprot16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InfoAlt() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("InfoAlt", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property OK16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OK16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Play16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Play16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RefreshAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RefreshAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Restart16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Restart16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RightArrow16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RightArrow16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQL() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SQL", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SQL16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SQL16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQLAdd16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SQLAdd16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQLDelete16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SQLDelete16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQLExe16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SQLExe16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQLRefresh16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SQLRefresh16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SSLogo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SSLogo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ServerAlt() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ServerAlt", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ServerWithNote32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ServerWithNote32", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Service16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Service16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ServiceAlt() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ServiceAlt", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ServiceAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ServiceAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Settings() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Settings", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SettingsAlt() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SettingsAlt", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Stop16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stop16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WriteNoteAlt() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("WriteNoteAlt", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property WriteNoteAlt16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WriteNoteAlt16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
