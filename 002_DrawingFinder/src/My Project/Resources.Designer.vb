Namespace My.Resources

    ''' <summary>
    ''' The project's images (My Project\Resources.resx): check marks of the filter menu and the
    ''' filter button's on/off images.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DrawingFinder.Resources", GetType(Resources).Assembly)
                End If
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

        Friend ReadOnly Property Check() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Check", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Uncheck() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Uncheck", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property filterON() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("filterON", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property filterOFF() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("filterOFF", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
