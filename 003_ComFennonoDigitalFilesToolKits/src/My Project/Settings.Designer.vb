'------------------------------------------------------------------------------
' My.Settings of the exe: the files the packaging reads beside the program (the metadata table
' template and the DTD files copied next to each metadata file), the XML-DSig / XML-Enc
' algorithm URIs written into the packages, and the default 卷次號.
'------------------------------------------------------------------------------

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        '''<summary>The file beside the program that must exist before packaging starts.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("DTDSchema.xml")> _
        Public ReadOnly Property DTDSchemaFile() As String
            Get
                Return CType(Me("DTDSchemaFile"), String)
            End Get
        End Property

        '''<summary>The metadata table template beside the program (MetaDataProcess.CreateDtdDS).</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("DTDSchema_99.xml")> _
        Public ReadOnly Property DTDSchemaFile_99() As String
            Get
                Return CType(Me("DTDSchemaFile_99"), String)
            End Get
        End Property

        '''<summary>Canonical XML 1.0, the CanonicalizationMethod of every package.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.w3.org/TR/2001/REC-xml-c14n-20010315")> _
        Public ReadOnly Property C_Algorithm() As String
            Get
                Return CType(Me("C_Algorithm"), String)
            End Get
        End Property

        '''<summary>SHA-1, the DigestMethod when SHA-1 is chosen.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.w3.org/2000/09/xmldsig#sha1")> _
        Public ReadOnly Property D_Algorithm() As String
            Get
                Return CType(Me("D_Algorithm"), String)
            End Get
        End Property

        '''<summary>Triple DES in CBC mode, the cipher of the encrypted files of a media package.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.w3.org/2001/04/xmlenc#tripledes-cbc")> _
        Public ReadOnly Property E_Algorithm() As String
            Get
                Return CType(Me("E_Algorithm"), String)
            End Get
        End Property

        '''<summary>RSA with SHA-1, the SignatureMethod when SHA-1 is chosen.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.w3.org/2000/09/xmldsig#rsa-sha1")> _
        Public ReadOnly Property S_Algorithm() As String
            Get
                Return CType(Me("S_Algorithm"), String)
            End Get
        End Property

        '''<summary>SHA-256, the DigestMethod when SHA-256 is chosen (the URI Util.GetFileHash knows).</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.w3.org/2001/04/xmldsig-more#sha256")> _
        Public ReadOnly Property D_256_Algorithm() As String
            Get
                Return CType(Me("D_256_Algorithm"), String)
            End Get
        End Property

        '''<summary>RSA with SHA-256, the SignatureMethod when SHA-256 is chosen.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.w3.org/2001/04/xmldsig-more#rsa-sha256")> _
        Public ReadOnly Property S_256_Algorithm() As String
            Get
                Return CType(Me("S_256_Algorithm"), String)
            End Get
        End Property

        '''<summary>The 卷次號 given to a document whose metadata has none.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public ReadOnly Property 預設卷次號內容() As String
            Get
                Return CType(Me("預設卷次號內容"), String)
            End Get
        End Property

        '''<summary>The DTD named by the metadata files (DocNoDesc.xml), copied beside them from DTDS.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("104_erencaps_utf8.dtd")> _
        Public ReadOnly Property Att4DTDFile() As String
            Get
                Return CType(Me("Att4DTDFile"), String)
            End Get
        End Property

        '''<summary>The basic tag declarations, copied beside the metadata files from DTDS.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("94_檔案基本標籤.ent")> _
        Public ReadOnly Property FileBasicTagFile() As String
            Get
                Return CType(Me("FileBasicTagFile"), String)
            End Get
        End Property

        '''<summary>The internal management tag declarations, copied beside the metadata files from DTDS.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("94_檔案內部管理標籤.ent")> _
        Public ReadOnly Property FileInternalTagFile() As String
            Get
                Return CType(Me("FileInternalTagFile"), String)
            End Get
        End Property

        '''<summary>The transfer tag declarations, copied beside the metadata files from DTDS.</summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("94_檔案交換用標籤.ent")> _
        Public ReadOnly Property FileTransferTagFile() As String
            Get
                Return CType(Me("FileTransferTagFile"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.Com.Fennono.DigitalFilesToolKits.My.MySettings
            Get
                Return Global.Com.Fennono.DigitalFilesToolKits.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
