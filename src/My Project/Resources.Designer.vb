Namespace My.Resources

    ''' <summary>The project's strongly typed resources (Resources.resx), written by hand: the
    ''' Visual Studio generator does not run under dotnet build.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FenreTia.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Filter2HS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Filter2HS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Paste_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Paste_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property closehs() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("closehs", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PreviousPageHS1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PreviousPageHS1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PropertiesHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PropertiesHS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveFormDesignHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SaveFormDesignHS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PlayHS1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PlayHS1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StopHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("StopHS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property EditTableHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EditTableHS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocumentHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocumentHS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btnPostRiv() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btnPostRiv", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OptionsHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OptionsHS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FenreTia1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FenreTia1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btnH16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btnH16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
