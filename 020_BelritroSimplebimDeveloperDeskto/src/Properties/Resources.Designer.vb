Option Strict On
Option Explicit On


Imports Belritro.Simplebim.Developer.Desktop
Namespace Properties

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("JalroNia.Desktop.Controls.Framework.Properties.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _001() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_001", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _002() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_002", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _003() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_003", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _004() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_004", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _005() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_005", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _006() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_006", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _007() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_007", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _008() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_008", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _010() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_010", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _014() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_014", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _018() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_018", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _020() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_020", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _021() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_021", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _022() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_022", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _023() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_023", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _024() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_024", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _026() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_026", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _027() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_027", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _028() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_028", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _029() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_029", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _030() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_030", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _032() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_032", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _036() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_036", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _038() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_038", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _039() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_039", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _043() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_043", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _044() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_044", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _046() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_046", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _047() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_047", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _048() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_048", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _050() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_050", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _052() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_052", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _053() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_053", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _054() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_054", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _056() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_056", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _057() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_057", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _058() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_058", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _059() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_059", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _060() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_060", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _073() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_073", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _074() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_074", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _075() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_075", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text001() As String
            Get
                Return CType(ResourceManager.GetString("cde", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_11", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text002() As String
            Get
                Return CType(ResourceManager.GetString("cdf", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text003() As String
            Get
                Return CType(ResourceManager.GetString("cdg", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _111() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_111", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _112() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_112", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text004() As String
            Get
                Return CType(ResourceManager.GetString("cdh", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text005() As String
            Get
                Return CType(ResourceManager.GetString("cdj", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text006() As String
            Get
                Return CType(ResourceManager.GetString("cdk", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _121() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_121", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _123() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_123", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _130() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_130", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text007() As String
            Get
                Return CType(ResourceManager.GetString("cdl", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text008() As String
            Get
                Return CType(ResourceManager.GetString("cdm", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _151() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_151", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _152() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_152", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _153() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_153", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _154() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_154", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _155() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_155", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text009() As String
            Get
                Return CType(ResourceManager.GetString("cdn", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property EMPTY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_161", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _162() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_162", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text010() As String
            Get
                Return CType(ResourceManager.GetString("cdo", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text011() As String
            Get
                Return CType(ResourceManager.GetString("cdp", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _163() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_163", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _164() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_164", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text012() As String
            Get
                Return CType(ResourceManager.GetString("cdq", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _165() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_165", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text013() As String
            Get
                Return CType(ResourceManager.GetString("cdr", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _19() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_19", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text014() As String
            Get
                Return CType(ResourceManager.GetString("cds", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text015() As String
            Get
                Return CType(ResourceManager.GetString("cdt", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text016() As String
            Get
                Return CType(ResourceManager.GetString("cdu", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text017() As String
            Get
                Return CType(ResourceManager.GetString("cdv", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text018() As String
            Get
                Return CType(ResourceManager.GetString("cdw", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text019() As String
            Get
                Return CType(ResourceManager.GetString("cdx", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property RESET() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_180", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _181() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_181", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _190() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_190", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _191() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_191", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _194() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_194", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _199() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_199", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _202() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_202", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _203() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_203", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _205() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_205", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _206() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_206", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _207() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_207", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _208() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_208", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _209() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_209", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _212() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_212", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _214() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_214", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _215() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_215", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _217() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_217", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _218() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_218", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _219() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_219", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _220() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_220", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _221() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_221", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _227() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_227", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _23() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_23", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _233() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_233", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _234() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_234", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _235() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_235", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _237() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_237", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _24() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_24", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _241() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_241", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _250() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_250", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text020() As String
            Get
                Return CType(ResourceManager.GetString("cdy", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text021() As String
            Get
                Return CType(ResourceManager.GetString("cdz", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text022() As String
            Get
                Return CType(ResourceManager.GetString("ce0", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text023() As String
            Get
                Return CType(ResourceManager.GetString("ce1", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text024() As String
            Get
                Return CType(ResourceManager.GetString("ce3", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text025() As String
            Get
                Return CType(ResourceManager.GetString("ce4", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text026() As String
            Get
                Return CType(ResourceManager.GetString("ce5", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text027() As String
            Get
                Return CType(ResourceManager.GetString("ce6", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _310() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_310", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _311() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_311", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _312() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_312", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _313() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_313", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _314() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_314", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _315() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_315", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _316() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_316", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _317() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_317", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _318() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_318", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _319() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_319", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _320() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_320", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_321", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _322() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_322", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _323() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_323", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _324() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_324", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _330() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_330", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _332() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_332", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _333() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_333", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _334() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_334", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _335() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_335", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _336() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_336", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _337() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_337", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _338() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_338", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _339() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_339", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _340() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_340", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _341() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_341", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _342() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_342", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _343() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_343", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _344() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_344", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _345() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_345", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _346() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_346", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _347() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_347", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _348() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_348", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _349() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_349", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _350() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_350", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _351() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_351", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _352() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_352", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text028() As String
            Get
                Return CType(ResourceManager.GetString("ce8", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text029() As String
            Get
                Return CType(ResourceManager.GetString("ce9", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text030() As String
            Get
                Return CType(ResourceManager.GetString("cea", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text031() As String
            Get
                Return CType(ResourceManager.GetString("ceb", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text032() As String
            Get
                Return CType(ResourceManager.GetString("cec", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text033() As String
            Get
                Return CType(ResourceManager.GetString("ced", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text034() As String
            Get
                Return CType(ResourceManager.GetString("cee", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text035() As String
            Get
                Return CType(ResourceManager.GetString("cef", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text036() As String
            Get
                Return CType(ResourceManager.GetString("ceg", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text037() As String
            Get
                Return CType(ResourceManager.GetString("ceh", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text038() As String
            Get
                Return CType(ResourceManager.GetString("cei", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text039() As String
            Get
                Return CType(ResourceManager.GetString("cej", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text040() As String
            Get
                Return CType(ResourceManager.GetString("cek", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text041() As String
            Get
                Return CType(ResourceManager.GetString("cel", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text042() As String
            Get
                Return CType(ResourceManager.GetString("cem", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text043() As String
            Get
                Return CType(ResourceManager.GetString("cen", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text044() As String
            Get
                Return CType(ResourceManager.GetString("ceo", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text045() As String
            Get
                Return CType(ResourceManager.GetString("cep", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text046() As String
            Get
                Return CType(ResourceManager.GetString("ceq", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text047() As String
            Get
                Return CType(ResourceManager.GetString("cer", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text048() As String
            Get
                Return CType(ResourceManager.GetString("ces", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text049() As String
            Get
                Return CType(ResourceManager.GetString("cet", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text050() As String
            Get
                Return CType(ResourceManager.GetString("ceu", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text051() As String
            Get
                Return CType(ResourceManager.GetString("cev", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text052() As String
            Get
                Return CType(ResourceManager.GetString("cew", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text053() As String
            Get
                Return CType(ResourceManager.GetString("cex", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text054() As String
            Get
                Return CType(ResourceManager.GetString("cey", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text055() As String
            Get
                Return CType(ResourceManager.GetString("cez", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text056() As String
            Get
                Return CType(ResourceManager.GetString("cf0", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text057() As String
            Get
                Return CType(ResourceManager.GetString("cf1", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text058() As String
            Get
                Return CType(ResourceManager.GetString("cf2", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text059() As String
            Get
                Return CType(ResourceManager.GetString("cf3", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text060() As String
            Get
                Return CType(ResourceManager.GetString("cf4", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text061() As String
            Get
                Return CType(ResourceManager.GetString("cf5", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text062() As String
            Get
                Return CType(ResourceManager.GetString("cf6", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text063() As String
            Get
                Return CType(ResourceManager.GetString("cf7", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text064() As String
            Get
                Return CType(ResourceManager.GetString("cf8", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text065() As String
            Get
                Return CType(ResourceManager.GetString("cf9", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text066() As String
            Get
                Return CType(ResourceManager.GetString("cfa", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text067() As String
            Get
                Return CType(ResourceManager.GetString("cfb", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text068() As String
            Get
                Return CType(ResourceManager.GetString("cfc", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text069() As String
            Get
                Return CType(ResourceManager.GetString("cfd", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text070() As String
            Get
                Return CType(ResourceManager.GetString("cfe", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text071() As String
            Get
                Return CType(ResourceManager.GetString("cff", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text072() As String
            Get
                Return CType(ResourceManager.GetString("cfg", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text073() As String
            Get
                Return CType(ResourceManager.GetString("cfh", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text074() As String
            Get
                Return CType(ResourceManager.GetString("cfi", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text075() As String
            Get
                Return CType(ResourceManager.GetString("cfj", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text076() As String
            Get
                Return CType(ResourceManager.GetString("cfk", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text077() As String
            Get
                Return CType(ResourceManager.GetString("cfl", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text078() As String
            Get
                Return CType(ResourceManager.GetString("cfm", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text079() As String
            Get
                Return CType(ResourceManager.GetString("cfn", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text080() As String
            Get
                Return CType(ResourceManager.GetString("cfo", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text081() As String
            Get
                Return CType(ResourceManager.GetString("cfp", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text082() As String
            Get
                Return CType(ResourceManager.GetString("cfq", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text083() As String
            Get
                Return CType(ResourceManager.GetString("cfr", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text084() As String
            Get
                Return CType(ResourceManager.GetString("cfs", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text085() As String
            Get
                Return CType(ResourceManager.GetString("cft", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text086() As String
            Get
                Return CType(ResourceManager.GetString("cfu", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text087() As String
            Get
                Return CType(ResourceManager.GetString("cfv", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text088() As String
            Get
                Return CType(ResourceManager.GetString("cfw", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text089() As String
            Get
                Return CType(ResourceManager.GetString("cfx", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text090() As String
            Get
                Return CType(ResourceManager.GetString("cfy", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text091() As String
            Get
                Return CType(ResourceManager.GetString("cfz", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text092() As String
            Get
                Return CType(ResourceManager.GetString("cg0", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text093() As String
            Get
                Return CType(ResourceManager.GetString("cg1", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text094() As String
            Get
                Return CType(ResourceManager.GetString("cg2", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text095() As String
            Get
                Return CType(ResourceManager.GetString("cg3", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text096() As String
            Get
                Return CType(ResourceManager.GetString("cg4", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text097() As String
            Get
                Return CType(ResourceManager.GetString("cg5", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text098() As String
            Get
                Return CType(ResourceManager.GetString("cg6", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text099() As String
            Get
                Return CType(ResourceManager.GetString("cg7", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text100() As String
            Get
                Return CType(ResourceManager.GetString("cg8", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text101() As String
            Get
                Return CType(ResourceManager.GetString("cg9", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text102() As String
            Get
                Return CType(ResourceManager.GetString("cga", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text103() As String
            Get
                Return CType(ResourceManager.GetString("cgb", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text104() As String
            Get
                Return CType(ResourceManager.GetString("cgc", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text105() As String
            Get
                Return CType(ResourceManager.GetString("cgd", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text106() As String
            Get
                Return CType(ResourceManager.GetString("cge", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text107() As String
            Get
                Return CType(ResourceManager.GetString("cgf", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text108() As String
            Get
                Return CType(ResourceManager.GetString("cgg", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text109() As String
            Get
                Return CType(ResourceManager.GetString("cgh", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text110() As String
            Get
                Return CType(ResourceManager.GetString("cgi", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text111() As String
            Get
                Return CType(ResourceManager.GetString("cgj", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text112() As String
            Get
                Return CType(ResourceManager.GetString("cgk", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text113() As String
            Get
                Return CType(ResourceManager.GetString("cgl", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text114() As String
            Get
                Return CType(ResourceManager.GetString("cgm", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text115() As String
            Get
                Return CType(ResourceManager.GetString("cgn", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text116() As String
            Get
                Return CType(ResourceManager.GetString("cgo", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text117() As String
            Get
                Return CType(ResourceManager.GetString("cgp", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text118() As String
            Get
                Return CType(ResourceManager.GetString("cgq", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text119() As String
            Get
                Return CType(ResourceManager.GetString("cgr", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text120() As String
            Get
                Return CType(ResourceManager.GetString("cgs", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text121() As String
            Get
                Return CType(ResourceManager.GetString("cgt", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text122() As String
            Get
                Return CType(ResourceManager.GetString("cgu", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text123() As String
            Get
                Return CType(ResourceManager.GetString("cgv", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text124() As String
            Get
                Return CType(ResourceManager.GetString("cgw", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text125() As String
            Get
                Return CType(ResourceManager.GetString("cgx", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text126() As String
            Get
                Return CType(ResourceManager.GetString("cgy", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text127() As String
            Get
                Return CType(ResourceManager.GetString("cgz", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text128() As String
            Get
                Return CType(ResourceManager.GetString("ch0", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text129() As String
            Get
                Return CType(ResourceManager.GetString("ch1", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text130() As String
            Get
                Return CType(ResourceManager.GetString("ch2", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text131() As String
            Get
                Return CType(ResourceManager.GetString("ch3", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text132() As String
            Get
                Return CType(ResourceManager.GetString("ch4", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text133() As String
            Get
                Return CType(ResourceManager.GetString("ch5", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_38", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _39() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_39", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _40() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_40", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_41", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text134() As String
            Get
                Return CType(ResourceManager.GetString("ch6", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text135() As String
            Get
                Return CType(ResourceManager.GetString("ch7", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text136() As String
            Get
                Return CType(ResourceManager.GetString("ch8", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text137() As String
            Get
                Return CType(ResourceManager.GetString("ch9", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text138() As String
            Get
                Return CType(ResourceManager.GetString("cha", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text139() As String
            Get
                Return CType(ResourceManager.GetString("chb", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text140() As String
            Get
                Return CType(ResourceManager.GetString("chc", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text141() As String
            Get
                Return CType(ResourceManager.GetString("chd", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text142() As String
            Get
                Return CType(ResourceManager.GetString("che", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text143() As String
            Get
                Return CType(ResourceManager.GetString("chf", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text144() As String
            Get
                Return CType(ResourceManager.GetString("chg", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text145() As String
            Get
                Return CType(ResourceManager.GetString("chh", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text146() As String
            Get
                Return CType(ResourceManager.GetString("chi", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text147() As String
            Get
                Return CType(ResourceManager.GetString("chj", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text148() As String
            Get
                Return CType(ResourceManager.GetString("chk", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text149() As String
            Get
                Return CType(ResourceManager.GetString("chl", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text150() As String
            Get
                Return CType(ResourceManager.GetString("chm", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text151() As String
            Get
                Return CType(ResourceManager.GetString("chn", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text152() As String
            Get
                Return CType(ResourceManager.GetString("cho", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text153() As String
            Get
                Return CType(ResourceManager.GetString("chp", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text154() As String
            Get
                Return CType(ResourceManager.GetString("chq", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text155() As String
            Get
                Return CType(ResourceManager.GetString("chr", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_42", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_45", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _49() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_49", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _51() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_51", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _61() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_61", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _63() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_63", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_64", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _65() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_65", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _66() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_66", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _67() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_67", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _68() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_68", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _69() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_69", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _70() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_70", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _71() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_71", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _72() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_72", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _73() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_73", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _74() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_74", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _75() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_75", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _76() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_76", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _77() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_77", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _78() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_78", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _79() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_79", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _80() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_80", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _81() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_81", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _82() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_82", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _83() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_83", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _84() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_84", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _85() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_85", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _86() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_86", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _87() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_87", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text156() As String
            Get
                Return CType(ResourceManager.GetString("chs", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text157() As String
            Get
                Return CType(ResourceManager.GetString("cht", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text158() As String
            Get
                Return CType(ResourceManager.GetString("chu", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text159() As String
            Get
                Return CType(ResourceManager.GetString("chv", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text160() As String
            Get
                Return CType(ResourceManager.GetString("chw", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _96() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_96", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _97() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_97", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text161() As String
            Get
                Return CType(ResourceManager.GetString("chx", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text162() As String
            Get
                Return CType(ResourceManager.GetString("chy", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text163() As String
            Get
                Return CType(ResourceManager.GetString("chz", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text164() As String
            Get
                Return CType(ResourceManager.GetString("ci0", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text165() As String
            Get
                Return CType(ResourceManager.GetString("ci1", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text166() As String
            Get
                Return CType(ResourceManager.GetString("ci2", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text167() As String
            Get
                Return CType(ResourceManager.GetString("ci3", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text168() As String
            Get
                Return CType(ResourceManager.GetString("ci4", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text169() As String
            Get
                Return CType(ResourceManager.GetString("ci5", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text170() As String
            Get
                Return CType(ResourceManager.GetString("ci6", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text171() As String
            Get
                Return CType(ResourceManager.GetString("ci7", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text172() As String
            Get
                Return CType(ResourceManager.GetString("ci8", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text173() As String
            Get
                Return CType(ResourceManager.GetString("ci9", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text174() As String
            Get
                Return CType(ResourceManager.GetString("cia", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text175() As String
            Get
                Return CType(ResourceManager.GetString("cib", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _iconOutput() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_iconOutput", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized string.
        '</summary>
        Friend ReadOnly Property Text176() As String
            Get
                Return CType(ResourceManager.GetString("cid", resourceCulture),String)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _92() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_92", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _history() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_history", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_10", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_15", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property printsm() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("printsm", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '<summary>
        '  Looks up a localized resource of type System.Drawing.Bitmap.
        '</summary>
        Friend ReadOnly Property _95() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_95", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
