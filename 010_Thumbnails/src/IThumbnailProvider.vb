Imports System.Drawing

Namespace Thumbnails
''' <summary>
''' Friend scope limits implementers and callers to this assembly; each member builds a
''' System.Drawing Image from the file at filePath.
''' </summary>
Friend Interface IThumbnailProvider
    Function GetThumbnail(ByVal filePath As String, ByVal width As Integer, ByVal height As Integer) As Image
    ''' <summary>
    ''' Capture mode is passed as a ThumbnailExtractor.SIIGBF value, and autoDetectCropNeeded lets
    ''' the implementation decide whether to crop.
    ''' </summary>
    Function GetThumbnailWithMode(ByVal filePath As String, ByVal tempImgFormat As ThumbnailExtractor.SIIGBF, ByVal width As Integer, ByVal height As Integer, ByVal autoDetectCropNeeded As Boolean) As Image
    ''' <summary>
    ''' This and the members below take only a height and leave the width to the implementation.
    ''' </summary>
    Function GetPreview(ByVal filePath As String, ByVal height As Integer) As Image
    Function GetSquareThumbnail(ByVal filePath As String, ByVal height As Integer) As Image
    Function GetFrame(ByVal filePath As String, ByVal height As Integer) As Image
    Function GetBadge(ByVal filePath As String, ByVal height As Integer) As Image
    Function GetMiniature(ByVal filePath As String, ByVal height As Integer) As Image
End Interface
End Namespace
