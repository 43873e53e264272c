Namespace My.Resources
    ''' <summary>The add-in's resources, embedded in its assembly.</summary>
    Friend Module Resources
        ''' <summary>The button icon, with 16, 24 and 32 pixel images.</summary>
        Friend ReadOnly Property ThumbnailList As System.Drawing.Icon
            Get
                Return New System.Drawing.Icon(GetType(Resources).Assembly.GetManifestResourceStream("ThumbnailList.ico"))
            End Get
        End Property
    End Module
End Namespace
