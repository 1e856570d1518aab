Namespace My.Resources

    ''' <summary>
    ''' 強型別資源類別，用於查詢當地語系化字串等。
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("USBVirusKiller.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Icon_USBVirusKiller() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon_USBVirusKiller"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Icon_Log() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Icon_Log"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property PNG_USBVirusKiller() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PNG_USBVirusKiller"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _Function() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Function"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CopyToClipboard() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CopyToClipboard"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExportToFile() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExportToFile"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
