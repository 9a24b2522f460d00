Namespace My.Resources

    ''' <summary>
    ''' The program's own resources (Resources.resx), by name.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("quateTra.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ' Blank placeholder art: the splash logo.
        Friend ReadOnly Property PE_logo_smaller() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PE_logo_smaller"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
