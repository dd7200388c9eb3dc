Namespace My.Resources

    ''' <summary>The program's pictures and icons (My Project/Resources.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("HclUI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property icon_running() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon_running"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icon_pause() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon_pause"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icon_stop() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon_stop"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property cableGreen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cableGreen"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cableDisconnect() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cableDisconnect"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Folder() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Folder"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Laptop() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Laptop"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Lantevan_Excaliper_II_näyttö_Small() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lantevan_Excaliper_II_näyttö_Small"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
