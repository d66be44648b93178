Namespace App.Icons
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class IconResources

        ''' <summary>
        ''' Shared by every caller in the process. It stays Nothing until the ResourceManager
        ''' property is first read, and from then on holds the one manager that all later bitmap
        ''' lookups reuse.
        ''' </summary>
        Private Shared resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Stays Nothing unless Culture is assigned. Every LoadBitmap function passes it straight
        ''' to GetObject, where Nothing means the calling thread's CurrentUICulture decides which
        ''' localized image is picked.
        ''' </summary>
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>
        ''' All members are Shared and the class has no instance fields, so an instance carries no
        ''' state and every lookup goes through the class itself.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            ' Only the base Object constructor runs; creating an instance neither builds the
            ' resource manager nor reads any resource.
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is created lazily on the first read, so loading the class opens no
                ' resources. Later reads skip to the return and reuse the same manager.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The base name comes from Lookup.ResourceKeys.GetString(4714), and the
                    ' manager searches this class's assembly and its satellite assemblies under
                    ' that name. A base name that matches nothing does not fail here; it fails
                    ' later, when GetObject throws MissingManifestResourceException.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(Lookup.ResourceKeys.GetString(4714), GetType(IconResources).Assembly)
                    ' Assigning only after construction finishes means the field never holds a
                    ' half-built manager. If the constructor throws, the field stays Nothing and
                    ' the next read tries again.
                    resourceMan = temp
                End If
                ' Every LoadBitmap function reaches the manager through this property, so none of
                ' them can run before it exists.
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
                ' Returns only what was last assigned, or Nothing if it was never set; it does not
                ' report the thread culture that lookups actually fall back to.
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                ' Because the field is Shared, the new value affects every later LoadBitmap call
                ' on every thread. Assigning Nothing returns lookups to each thread's own
                ' CurrentUICulture. Bitmaps already returned are not reloaded.
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap01() As System.Drawing.Bitmap
            ' GetObject walks the culture fallback chain. For example, with Culture set to fr-FR
            ' and the image present only in the neutral resources, the lookup tries fr-FR, then
            ' fr, then neutral, and returns the neutral image.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4134), resourceCulture)
            ' If no resource matches the key, GetObject yields Nothing and CType passes that
            ' Nothing on to the caller. An entry of another type throws InvalidCastException
            ' instead.
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap02() As System.Drawing.Bitmap
            ' Same lookup path as LoadBitmap01 but with the key from GetString(4146); the result
            ' depends on the Culture value at the time of the call.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4146), resourceCulture)
            ' The cast is the only type check, so a non-image entry under this key fails here and
            ' not at the GetObject call.
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap03() As System.Drawing.Bitmap
            ' The key comes from Lookup.ResourceKeys.GetString(4182), so any change to that key
            ' changes which image this function returns.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4182), resourceCulture)
            ' Callers should be ready for Nothing when no resource matches the key in any culture
            ' of the fallback chain.
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap04() As System.Drawing.Bitmap
            ' The first call to any LoadBitmap function also creates the shared manager, so that
            ' call carries the one-time setup cost.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4790), resourceCulture)
            ' Like the others, this returns the object GetObject produced, with no caching of its
            ' own in this class.
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap05() As System.Drawing.Bitmap
            ' Uses the shared resourceCulture field directly rather than the Culture property; the
            ' value is the same either way.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4210), resourceCulture)
            ' A Nothing result here means no matching resource was found; it is not an error.
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap06() As System.Drawing.Bitmap
            ' If the manager's base name matches no resources in the assembly, this call throws
            ' MissingManifestResourceException rather than returning Nothing.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4834), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap07() As System.Drawing.Bitmap
            ' Key from GetString(4226); the lookup order and culture rules are the same as in
            ' LoadBitmap01.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4226), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap08() As System.Drawing.Bitmap
            ' Key from GetString(4866). A localized copy in a satellite assembly wins over the
            ' neutral image when the active culture matches it.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4866), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap09() As System.Drawing.Bitmap
            ' Key from GetString(4252); the returned value is Nothing when no resource matches the
            ' key.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4252), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap10() As System.Drawing.Bitmap
            ' Reading ResourceManager here may be the first read, which builds the shared manager.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4908), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap11() As System.Drawing.Bitmap
            ' Key from GetString(4948); the culture used is whatever Culture holds at the moment
            ' of the call.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4948), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap12() As System.Drawing.Bitmap
            ' Key from GetString(4276); an entry under this key that is not a Bitmap makes the
            ' cast below throw.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4276), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap13() As System.Drawing.Bitmap
            ' Key from GetString(4976); this follows the same fallback from specific culture to
            ' parent culture to neutral.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4976), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap14() As System.Drawing.Bitmap
            ' Key from GetString(4296); Nothing for resourceCulture defers to the calling thread's
            ' CurrentUICulture.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4296), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap15() As System.Drawing.Bitmap
            ' Key from GetString(5012); as with every function here, its result is tied to that
            ' single key.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5012), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap16() As System.Drawing.Bitmap
            ' Key from GetString(4310); repeated calls go through GetObject again because this
            ' class keeps no cache of its own.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4310), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap17() As System.Drawing.Bitmap
            ' Key from GetString(5042); a missing resource reaches the caller as Nothing.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5042), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap18() As System.Drawing.Bitmap
            ' Key from GetString(4322); the culture rules are the same as in LoadBitmap01.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4322), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap19() As System.Drawing.Bitmap
            ' Key from GetString(5070); changing Culture between two calls can make them return
            ' different localized images.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5070), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap20() As System.Drawing.Bitmap
            ' Key from GetString(5114); the type is checked only by the cast on the next line.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5114), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap21() As System.Drawing.Bitmap
            ' Key from GetString(5132); neutral resources are the last stop in the fallback chain.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5132), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap22() As System.Drawing.Bitmap
            ' Key from GetString(4388); the shared manager is reused, not rebuilt.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4388), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap23() As System.Drawing.Bitmap
            ' Key from GetString(5166); Nothing is returned when no resource matches the key.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5166), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap24() As System.Drawing.Bitmap
            ' Key from GetString(5202); the active culture comes from resourceCulture or, when
            ' that is Nothing, from the thread.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5202), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap25() As System.Drawing.Bitmap
            ' Key from GetString(4408); an entry of the wrong type throws InvalidCastException at
            ' the cast.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4408), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap26() As System.Drawing.Bitmap
            ' Key from GetString(5230); the lookup follows the same path as all the other
            ' LoadBitmap functions.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5230), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap27() As System.Drawing.Bitmap
            ' Key from GetString(4436); a resource set that cannot be found throws, while a
            ' missing key alone returns Nothing.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4436), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap28() As System.Drawing.Bitmap
            ' Key from GetString(5274); the result reflects Culture as it is at call time.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5274), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap29() As System.Drawing.Bitmap
            ' Key from GetString(4464); the cached manager is created on first use if no earlier
            ' call built it.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4464), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap30() As System.Drawing.Bitmap
            ' Key from GetString(5318); any satellite assembly matching the active culture is
            ' searched before the neutral resources.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5318), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap31() As System.Drawing.Bitmap
            ' Key from GetString(4492); callers must handle a Nothing result.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4492), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap32() As System.Drawing.Bitmap
            ' Key from GetString(5362); lookup and cast behave exactly as in LoadBitmap01.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5362), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap33() As System.Drawing.Bitmap
            ' Key from GetString(4520); Culture set to Nothing defers to each thread's UI culture.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4520), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap34() As System.Drawing.Bitmap
            ' Key from GetString(5406); a non-Bitmap entry under this key fails at the cast.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5406), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap35() As System.Drawing.Bitmap
            ' Key from GetString(4544); this uses the same shared manager and culture as every
            ' other function.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(4544), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend Shared Function LoadBitmap36() As System.Drawing.Bitmap
            ' Key from GetString(5446); like every function above it, this depends on the shared
            ' manager and on whatever Culture holds at call time.
            Dim obj As Object = ResourceManager.GetObject(Lookup.ResourceKeys.GetString(5446), resourceCulture)
            Return CType(obj, System.Drawing.Bitmap)
        End Function
    End Class
End Namespace
