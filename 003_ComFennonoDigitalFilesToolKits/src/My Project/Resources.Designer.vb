'------------------------------------------------------------------------------
' My.Resources of the exe: the images of Resources.resx. They are stored there as the bytes of
' their PNG files and turned into a Bitmap on each read.
'------------------------------------------------------------------------------

Imports System

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Com.Fennono.DigitalFilesToolKits.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Private Function GetBitmap(ByVal name As String) As System.Drawing.Bitmap
            Dim bytes As Byte() = CType(ResourceManager.GetObject(name, resourceCulture), Byte())
            Return New System.Drawing.Bitmap(New System.IO.MemoryStream(bytes))
        End Function

        Friend ReadOnly Property banner_01() As System.Drawing.Bitmap
            Get
                Return GetBitmap("banner_01")
            End Get
        End Property

        Friend ReadOnly Property banner_02() As System.Drawing.Bitmap
            Get
                Return GetBitmap("banner_02")
            End Get
        End Property

        Friend ReadOnly Property banner_03() As System.Drawing.Bitmap
            Get
                Return GetBitmap("banner_03")
            End Get
        End Property

        Friend ReadOnly Property logo() As System.Drawing.Bitmap
            Get
                Return GetBitmap("logo")
            End Get
        End Property
    End Module
End Namespace
