Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the images in My Project/Resources.resx.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Outlook_cRMConnector.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property Assign_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Assign_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Company_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Company_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Link_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Link_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Persons_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Persons_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Search_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ShowIncRM_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ShowIncRM_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module

End Namespace
