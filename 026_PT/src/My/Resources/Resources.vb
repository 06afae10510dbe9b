' The program's images (My.Resources), blank placeholders in Resources.resx under the names the forms use.
Namespace My.Resources

    ''' <summary>
    ''' Each property below looks up the image stored under exactly its own key through one shared
    ''' ResourceManager and casts it to Bitmap.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' Stays Nothing until the first lookup, then holds the same manager for the rest of the
        ''' process.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is created lazily without a lock. Two threads arriving together may
                ' each build one, and the last assignment is kept. Both read the same resource set
                ' of this assembly.
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("Prisma.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Abandon() As Global.System.Drawing.Bitmap
            Get
                ' CType on an object that is not a Bitmap throws InvalidCastException. Nothing
                ' passes through unchanged.
                Return CType(ResourceManager.GetObject("Abandon"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Arrows() As Global.System.Drawing.Bitmap
            Get
                ' GetObject returns Nothing for a key with no entry, so a misspelt key shows up
                ' only as a missing image, not as an error.
                Return CType(ResourceManager.GetObject("Arrows"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete16() As Global.System.Drawing.Bitmap
            Get
                ' The digits are part of the key, so Delete16 and Plus16 are looked up only under
                ' those exact strings.
                Return CType(ResourceManager.GetObject("Delete16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImportHeader() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ImportHeader"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MH() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MH"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MIRAVELSettings() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MIRAVELSettings"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Open() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Open"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Panoramo() As Global.System.Drawing.Bitmap
            Get
                ' Lookup is case-sensitive by default, so every key string must match its resx
                ' entry letter for letter.
                Return CType(ResourceManager.GetObject("Panoramo"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pipe() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Pipe"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Plus16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Plus16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Preview() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Preview"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As Global.System.Drawing.Bitmap
            Get
                ' Save, Save16 and Save256 are three separate entries. Changing one image leaves
                ' the other two as they are.
                Return CType(ResourceManager.GetObject("Save"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save256() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save256"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Snapshot() As Global.System.Drawing.Bitmap
            Get
                ' Each property's key string repeats the property name. Renaming a property
                ' without renaming the resx entry breaks the lookup silently.
                Return CType(ResourceManager.GetObject("Snapshot"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Tag() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Tag"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Unfolded() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Unfolded"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cancel256() As Global.System.Drawing.Bitmap
            Get
                ' Lower-case keys such as cancel256 and data_apply32 must keep their case in the
                ' resx file.
                Return CType(ResourceManager.GetObject("cancel256"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property data_apply32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("data_apply32"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property error16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("error16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pwvermessung() As Global.System.Drawing.Bitmap
            Get
                ' The key text is matched verbatim, whatever its spelling.
                Return CType(ResourceManager.GetObject("pwvermessung"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ruler() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ruler"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property template_add256() As Global.System.Drawing.Bitmap
            Get
                ' template_add256 and template_remove are separate keys. Only the first carries a
                ' digit suffix, and the lookups do not share a stem.
                Return CType(ResourceManager.GetObject("template_add256"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property template_remove() As Global.System.Drawing.Bitmap
            Get
                ' Adding an image means adding both a resx entry and a property here with the same
                ' key string.
                Return CType(ResourceManager.GetObject("template_remove"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
