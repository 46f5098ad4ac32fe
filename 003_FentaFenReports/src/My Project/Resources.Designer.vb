Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The resources of Resources.resx: placeholder art, blank cursors and a blank icon.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("FentaFen.Reports.Resources", GetType(Resources).Assembly)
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

        ''' <summary>
        ''' The icon of the print preview window, kept as the bytes of an .ico file.
        ''' </summary>
        Friend ReadOnly Property document_view() As Global.System.Drawing.Icon
            Get
                Dim obj As Byte() = CType(ResourceManager.GetObject("document_view", resourceCulture), Byte())
                Return New Global.System.Drawing.Icon(New Global.System.IO.MemoryStream(obj))
            End Get
        End Property

        Friend ReadOnly Property textCursor() As Byte()
            Get
                Return CType(ResourceManager.GetObject("textCursor", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property DRAGCOPYCursor() As Byte()
            Get
                Return CType(ResourceManager.GetObject("DRAGCOPYCursor", resourceCulture), Byte())
            End Get
        End Property
    End Module
End Namespace
