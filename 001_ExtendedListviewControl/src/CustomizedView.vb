Namespace ExtendedListviewControl
    ''' <summary>
    ''' Members take values 0 to 4 in order, so Details is the default value.
    ''' </summary>
    Public Enum CustomizedView
        Details
        List
        LargeIcons
        ExtraLargeIcons
        Thumbnails
    End Enum
End Namespace
