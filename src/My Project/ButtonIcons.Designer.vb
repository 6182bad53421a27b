Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class for the images of the Add and Remove buttons.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class ButtonIcons

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ButtonIcons", GetType(ButtonIcons).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property Critical() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Critical"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property OK() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OK"), System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
