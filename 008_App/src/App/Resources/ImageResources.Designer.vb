Option Strict On
Option Explicit On


Namespace App.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class ImageResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(Lookup.ResourceKeys.GetString(5474), GetType(ImageResources).Assembly)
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
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap01() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4134), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4146), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4182), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4790), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4210), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4834), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4226), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4866), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4252), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4908), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4948), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4276), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4976), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4296), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5012), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4310), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5042), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap18() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4322), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap19() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5070), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5114), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5132), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4388), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5166), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5202), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap25() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4408), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap26() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5230), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap27() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4436), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5274), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap29() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4464), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap30() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5318), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4492), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5362), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap33() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4520), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap34() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5406), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap35() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4544), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared ReadOnly Property ResourceBitmap36() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5446), resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
