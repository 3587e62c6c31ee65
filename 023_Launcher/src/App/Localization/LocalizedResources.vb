' Exposes the assembly's embedded resources as typed read-only properties, and each resource
' property reads through one shared ResourceManager. That manager is created on first use and
' cached in a private field. Every getter passes the module-wide culture override along with its
' key. String properties go through GetString, while the icon and bitmap properties go through
' GetObject and convert the result with CType. No call order is required, because reading any
' property first triggers creation of the manager.
Option Strict Off
Option Explicit On

Namespace App.Localization

    '''<summary>
    '''  A strongly-typed resource module, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module LocalizedResources

        ''' <summary>
        ''' Cached manager shared by every property in the module. It stays Nothing until the
        ''' ResourceManager getter runs for the first time, and after that the same instance serves
        ''' all lookups.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Culture override passed to every lookup. While it is Nothing, ResourceManager resolves
        ''' resources against the current thread's CurrentUICulture, so each thread can see its own
        ''' language.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this module.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' ReferenceEquals tests object identity against Nothing, so no overloaded equality
                ' comparison is involved. The check runs on every access, but the body only
                ' executes while the field is still unset.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The base name and this module's assembly tell the manager where to find the
                    ' neutral resources and the culture-specific satellite assemblies. If no
                    ' embedded resource matches this base name, the constructor still succeeds,
                    ' and the failure surfaces as a MissingManifestResourceException on the first
                    ' GetString or GetObject call.
                    resourceMan = New Global.System.Resources.ResourceManager("ZenreLix.Resources", GetType(LocalizedResources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource module.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                ' Returns whatever was last assigned, or Nothing if the culture was never set.
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                ' The override is stored in a module-level field rather than per thread, so a
                ' change affects every later lookup on every thread. For example, after assigning
                ' a culture such as fr-FR, StringResource01 looks in that culture's satellite
                ' first and then falls back to its parent cultures and finally the neutral
                ' resources. Assigning Nothing returns lookups to the thread's UI culture.
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property StringResource01() As String
            Get
                ' GetString returns Nothing when no culture in the fallback chain has this key, so
                ' callers should expect Nothing. It throws InvalidOperationException if the stored
                ' value exists but is not a string.
                Return ResourceManager.GetString("StringResource01", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IconResource() As System.Drawing.Icon
            Get
                ' GetObject returns Nothing when the key is missing, instead of throwing.
                Dim obj As Object = ResourceManager.GetObject("IconResource", resourceCulture)
                ' CType passes Nothing through unchanged, but throws InvalidCastException if the
                ' stored object is not an Icon.
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property StringResource02() As String
            Get
                ' The key string must match the entry name in the resources exactly, because the
                ' lookup does not check it at compile time. Renaming this property alone is
                ' harmless, but changing the literal breaks the lookup.
                Return ResourceManager.GetString("StringResource02", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource03() As String
            Get
                Return ResourceManager.GetString("StringResource03", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource04() As String
            Get
                Return ResourceManager.GetString("StringResource04", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource05() As String
            Get
                Return ResourceManager.GetString("StringResource05", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource06() As String
            Get
                Return ResourceManager.GetString("StringResource06", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource07() As String
            Get
                Return ResourceManager.GetString("StringResource07", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource08() As String
            Get
                ' Each access performs a fresh lookup, with no caching in this module. Reading the
                ' property repeatedly in a loop therefore repeats the culture fallback search each
                ' time.
                Return ResourceManager.GetString("StringResource08", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource09() As String
            Get
                Return ResourceManager.GetString("StringResource09", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource10() As String
            Get
                ' The culture is read from the field at call time, so two reads of this property
                ' can return different text if Culture is reassigned between them.
                Return ResourceManager.GetString("StringResource10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource11() As String
            Get
                Return ResourceManager.GetString("StringResource11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource01() As System.Drawing.Bitmap
            Get
                ' Same pattern as IconResource, but the result is converted to Bitmap. An entry
                ' stored as a different image type fails the CType on the next line.
                Dim obj As Object = ResourceManager.GetObject("BitmapResource01", resourceCulture)
                ' A missing key yields Nothing here rather than an exception, so UI code that
                ' assigns the result directly to an image property receives no image.
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringResource12() As String
            Get
                Return ResourceManager.GetString("StringResource12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource13() As String
            Get
                Return ResourceManager.GetString("StringResource13", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource14() As String
            Get
                Return ResourceManager.GetString("StringResource14", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource15() As String
            Get
                Return ResourceManager.GetString("StringResource15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource16() As String
            Get
                Return ResourceManager.GetString("StringResource16", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource17() As String
            Get
                Return ResourceManager.GetString("StringResource17", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource18() As String
            Get
                Return ResourceManager.GetString("StringResource18", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource19() As String
            Get
                Return ResourceManager.GetString("StringResource19", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource20() As String
            Get
                ' As with every string getter here, a key that exists only in some satellite
                ' assemblies still resolves in other cultures through fallback to the neutral
                ' resources.
                Return ResourceManager.GetString("StringResource20", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource21() As String
            Get
                Return ResourceManager.GetString("StringResource21", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource22() As String
            Get
                Return ResourceManager.GetString("StringResource22", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource23() As String
            Get
                Return ResourceManager.GetString("StringResource23", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource24() As String
            Get
                Return ResourceManager.GetString("StringResource24", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource25() As String
            Get
                Return ResourceManager.GetString("StringResource25", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource02() As System.Drawing.Bitmap
            Get
                ' Resolution works the same as for the other bitmaps. Because the culture override
                ' applies here too, a satellite assembly can supply a different image for a
                ' specific culture.
                Dim obj As Object = ResourceManager.GetObject("BitmapResource02", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource03() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource03", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource04() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource04", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource05() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource05", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource06() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource06", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource07() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource07", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource08() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource08", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource09() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource09", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource10() As System.Drawing.Bitmap
            Get
                ' If a bitmap entry is missing from the resources, this getter returns Nothing and
                ' does not raise an error.
                Dim obj As Object = ResourceManager.GetObject("BitmapResource10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource12", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource13", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource14", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource15", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource17", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource18() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource18", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource19() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource19", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource20() As System.Drawing.Bitmap
            Get
                ' A cast failure is raised inside the getter, so the caller sees an
                ' InvalidCastException thrown from the property read itself.
                Dim obj As Object = ResourceManager.GetObject("BitmapResource20", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource21() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource21", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringResource26() As String
            Get
                ' The string keys resume here after the block of bitmap keys. The numbering of
                ' keys and properties does not follow their order in the file.
                Return ResourceManager.GetString("StringResource26", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource27() As String
            Get
                Return ResourceManager.GetString("StringResource27", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource28() As String
            Get
                Return ResourceManager.GetString("StringResource28", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource29() As String
            Get
                Return ResourceManager.GetString("StringResource29", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource30() As String
            Get
                Return ResourceManager.GetString("StringResource30", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource31() As String
            Get
                Return ResourceManager.GetString("StringResource31", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource32() As String
            Get
                Return ResourceManager.GetString("StringResource32", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource33() As String
            Get
                Return ResourceManager.GetString("StringResource33", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource34() As String
            Get
                Return ResourceManager.GetString("StringResource34", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource35() As String
            Get
                Return ResourceManager.GetString("StringResource35", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource36() As String
            Get
                ' Like every string getter here, the key is a literal that repeats the property
                ' name.
                Return ResourceManager.GetString("StringResource36", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource22() As System.Drawing.Bitmap
            Get
                ' Follows the same GetObject-then-CType pattern as the earlier bitmaps, and
                ' behaves the same on a missing or mistyped entry.
                Dim obj As Object = ResourceManager.GetObject("BitmapResource22", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource23", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BitmapResource24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BitmapResource24", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property StringResource37() As String
            Get
                Return ResourceManager.GetString("StringResource37", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource38() As String
            Get
                Return ResourceManager.GetString("StringResource38", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource39() As String
            Get
                Return ResourceManager.GetString("StringResource39", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource40() As String
            Get
                Return ResourceManager.GetString("StringResource40", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource41() As String
            Get
                Return ResourceManager.GetString("StringResource41", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StringResource42() As String
            Get
                ' A null result from this getter means the key is absent from every culture in the
                ' fallback chain.
                Return ResourceManager.GetString("StringResource42", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ServiceUserString() As String
            Get
                ' Looked up under the literal key ServiceUserString, which is the same as the
                ' property name.
                Return ResourceManager.GetString("ServiceUserString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TertiaryResourceText() As String
            Get
                ' The key TertiaryResourceText follows the same naming rule, with the literal
                ' identical to the property name.
                Return ResourceManager.GetString("TertiaryResourceText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property xHPEceMABW() As String
            Get
                ' Key and property name are both xHPEceMABW. The lookup depends only on the
                ' literal, so the two must be kept identical when either is edited.
                Return ResourceManager.GetString("xHPEceMABW", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property pFOE2g9obj() As String
            Get
                ' Key pFOE2g9obj is passed verbatim. Casing matters because the manager's default
                ' lookup is case-sensitive.
                Return ResourceManager.GetString("pFOE2g9obj", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Ginx9EyQXp() As String
            Get
                ' Key Ginx9EyQXp resolves like the other strings, using the module culture or else
                ' the thread UI culture.
                Return ResourceManager.GetString("Ginx9EyQXp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SplashImage() As System.Drawing.Bitmap
            Get
                ' This is the last image getter. It uses the same lazily created manager and
                ' culture override as all the earlier properties.
                Dim obj As Object = ResourceManager.GetObject("SplashImage", resourceCulture)
                ' Returns Nothing when SplashImage is absent, and throws InvalidCastException when
                ' the stored entry is not a Bitmap.
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
