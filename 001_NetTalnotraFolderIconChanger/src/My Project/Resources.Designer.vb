Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Net.Talnotra.FolderIconChanger.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property FolderIconChanger() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("FolderIconChanger"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property FolderIconChangerIcon_64() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FolderIconChangerIcon_64"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WarningHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WarningHS"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
