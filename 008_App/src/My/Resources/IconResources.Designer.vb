Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>  _
    Friend Class IconResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("My.Resources.Resources", GetType(IconResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetAddNotificationBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-add-notification-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetAveragePriceBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-average-price-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetBackgroundBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-background-48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetBingeWatchingNavBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-binge-watching_nav-1-32", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetBrightnessBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-brightness-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetCleaningBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-cleaning-100", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetCloseBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-close-96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetCopyrightBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-copyright-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetDiscDriveBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-disc-drive-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetEqualizerBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-equalizer-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetFilmReelBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-Film_Reel-48", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetFingerprintBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-fingerprint-96", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetFrozenBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-frozen-100", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetFullScreenBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-full-screen-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetIdeaBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-idea-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetMinusBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-minus-144", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetMoreBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-more-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetMuteBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-mute-80", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function GetOilCanBitmap() As System.Drawing.Bitmap
            Dim obj As Object = ResourceManager.GetObject("icons8-Oil_can-64", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Function
    End Class
End Namespace
