Namespace My.Resources

    'Strongly typed access to the pictures of My Project/Resources.resx.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SIMACO.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property other_connection_direct_diagram() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("other_connection_direct_diagram"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property other_connection_through_a_router_diagram() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("other_connection_through_a_router_diagram"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property other_usb_symbol() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("other_usb_symbol"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
