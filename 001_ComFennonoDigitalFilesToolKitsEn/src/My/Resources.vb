Namespace My.Resources

    '專案的圖片資源（內嵌於組件中）
    Friend Module Resources
        Friend ReadOnly Property watermark() As System.Drawing.Bitmap
            Get
                ' Each read builds a new Bitmap from the embedded stream, which the caller should
                ' dispose. A wrong resource name yields a Nothing stream and the constructor
                ' throws.
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("Com.Fennono.DigitalFilesToolKits.Entity.watermark.png"))
            End Get
        End Property
    End Module
End Namespace
