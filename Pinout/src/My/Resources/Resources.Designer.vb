Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The images of the part (My/Resources/Resources.resx): plain placeholder pictures in solid
    ''' colours, so the LED states can be told apart.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Pinout.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property LEDOff() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LEDOff", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property LEDRed() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LEDRed", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property LEDGreen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LEDGreen", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property LEDOrange() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LEDOrange", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property LEDPower() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LEDPower", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property smallLEDOff() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("smallLEDOff", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property smallLEDRed() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("smallLEDRed", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property smallLEDGreen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("smallLEDGreen", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property smallLEDOrange() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("smallLEDOrange", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property arrow_down() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_down", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property arrow_up() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_up", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property warning_w() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("warning_w", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property LPT() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LPT", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property DB25() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DB25", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property AXBB1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AXBB1", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property AXBB2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AXBB2", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property Analog() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Analog", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
