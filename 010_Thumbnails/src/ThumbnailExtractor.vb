Namespace Thumbnails
    ''' <summary>
    ''' Thumbnail extraction through the shell's image factory; holds the flags that
    ''' IThumbnailProvider.GetThumbnailWithMode passes on.
    ''' </summary>
    Friend Class ThumbnailExtractor
        ''' <summary>
        ''' The shell image factory's flags (IShellItemImageFactory.GetImage).
        ''' </summary>
        <Flags()>
        Friend Enum SIIGBF
            SIIGBF_RESIZETOFIT = &H0
            SIIGBF_BIGGERSIZEOK = &H1
            SIIGBF_MEMORYONLY = &H2
            SIIGBF_ICONONLY = &H4
            SIIGBF_THUMBNAILONLY = &H8
            SIIGBF_INCACHEONLY = &H10
        End Enum
    End Class
End Namespace
