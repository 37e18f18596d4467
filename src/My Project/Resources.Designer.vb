Option Strict On
Option Explicit On

Namespace My.Resources

    'The project's images (My Project/Resources.resx), read through one ResourceManager.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ixtatec.Resources", GetType(Resources).Assembly)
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

        Private Function GetBitmap(ByVal name As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(name, resourceCulture), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property _12button_default() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("_12button_default")
            End Get
        End Property

        Friend ReadOnly Property _12button_over() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("_12button_over")
            End Get
        End Property

        Friend ReadOnly Property _12button_pressed() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("_12button_pressed")
            End Get
        End Property

        Friend ReadOnly Property _12pic() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("_12pic")
            End Get
        End Property

        Friend ReadOnly Property button_nextbackquit_basic() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("button_nextbackquit_basic")
            End Get
        End Property

        Friend ReadOnly Property fail() As Global.System.Drawing.Bitmap
            Get
                Return GetBitmap("fail")
            End Get
        End Property
    End Module
End Namespace
