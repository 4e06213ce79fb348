Namespace My.Resources

    ''' <summary>
    ''' The project's resources (My/Resources.resx), read through one ResourceManager.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("brateLor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Splash_Screen_Max6() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Splash_Screen_Max6"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
