' Defines a fixed catalogue of string identifiers, split by group over several partial
' declarations of one class. Each identifier has the shape "MVD:", then a three-letter group (BSA,
' VBL, ICC or GSA), a hyphen and a three-digit number. Every identifier is a Public Const, so
' callers read it through the class name without creating an object, and the private constructor
' blocks creation from outside. Besides the constants, the class holds one shared list of strings.
' The constants need no setup, so they can be read in any order and from any thread.
Partial Public Class LegacyIdentities

#Region "Fields"

    ''' <summary>
    ''' Because it is Shared, there is one list for the whole class, and every caller in the
    ''' application domain sees the same instance. The declaration has no initializer, so the field
    ''' holds Nothing until some code assigns a list, and code that calls members on it must allow
    ''' for that. List(Of String) is not synchronized, so concurrent writers would need their own
    ''' locking.
    ''' </summary>
    Private Shared legacyKeys As List(Of String)

#End Region 'Fields

#Region "Methods"

    ''' <summary>
    ''' Private so that code outside the class cannot create an instance, which leaves the shared
    ''' members as the only way in. All partial declarations share this one class, so adding a
    ''' public constructor in any of them would allow instances again.
    ''' </summary>
    Private Sub New()

        ' Runs the Object base constructor; the class has no instance fields to set, so nothing
        ' else happens during construction.
        MyBase.New()
    End Sub

#End Region 'Methods

End Class

#Region "Keys"
#Region "BSA"
Partial Public Class LegacyIdentities

    ''' <summary>
    ''' Each name encodes the same group and number as its value: KEY_BSA007 maps to "MVD:BSA-007",
    ''' with the group letters after KEY_ and the three digits after the hyphen, zero-padded so that
    ''' 7 becomes 007. Because these are Const, the compiler copies each value into every calling
    ''' assembly. Changing a value therefore means rebuilding all code that references it, or older
    ''' callers keep the old text.
    ''' </summary>
    Public Const KEY_BSA007 As String = "MVD:BSA-007"
    Public Const KEY_BSA008 As String = "MVD:BSA-008"
    Public Const KEY_BSA009 As String = "MVD:BSA-009"
    Public Const KEY_BSA010 As String = "MVD:BSA-010"
    ''' <summary>
    ''' The numbers skip values, here going from 010 to 012, so a key cannot be built by counting up
    ''' from the first one; use the named constant instead. A hand-formatted string such as
    ''' "MVD:BSA-011" matches none of the keys in this group.
    ''' </summary>
    Public Const KEY_BSA012 As String = "MVD:BSA-012"
    Public Const KEY_BSA013 As String = "MVD:BSA-013"
    Public Const KEY_BSA014 As String = "MVD:BSA-014"
    Public Const KEY_BSA015 As String = "MVD:BSA-015"
    Public Const KEY_BSA016 As String = "MVD:BSA-016"
    Public Const KEY_BSA022 As String = "MVD:BSA-022"
    Public Const KEY_BSA024 As String = "MVD:BSA-024"
    Public Const KEY_BSA025 As String = "MVD:BSA-025"
    Public Const KEY_BSA026 As String = "MVD:BSA-026"
    Public Const KEY_BSA027 As String = "MVD:BSA-027"
    Public Const KEY_BSA028 As String = "MVD:BSA-028"
    Public Const KEY_BSA029 As String = "MVD:BSA-029"
    Public Const KEY_BSA030 As String = "MVD:BSA-030"
    Public Const KEY_BSA031 As String = "MVD:BSA-031"
    Public Const KEY_BSA032 As String = "MVD:BSA-032"
    Public Const KEY_BSA033 As String = "MVD:BSA-033"
    Public Const KEY_BSA039 As String = "MVD:BSA-039"
    Public Const KEY_BSA040 As String = "MVD:BSA-040"
    Public Const KEY_BSA041 As String = "MVD:BSA-041"
    Public Const KEY_BSA042 As String = "MVD:BSA-042"

    ''' <summary>
    ''' Under the default Option Compare Binary, the = operator compares these values character by
    ''' character and case-sensitively, as String.Equals does by default. So "mvd:bsa-043" would not
    ''' match KEY_BSA043, and keys read from outside must keep the exact upper-case form.
    ''' </summary>
    Public Const KEY_BSA043 As String = "MVD:BSA-043"
    Public Const KEY_BSA044 As String = "MVD:BSA-044"
    Public Const KEY_BSA045 As String = "MVD:BSA-045"
    Public Const KEY_BSA047 As String = "MVD:BSA-047"
    Public Const KEY_BSA048 As String = "MVD:BSA-048"
    Public Const KEY_BSA050 As String = "MVD:BSA-050"
    Public Const KEY_BSA051 As String = "MVD:BSA-051"
    Public Const KEY_BSA052 As String = "MVD:BSA-052"
    Public Const KEY_BSA053 As String = "MVD:BSA-053"
    Public Const KEY_BSA054 As String = "MVD:BSA-054"
    Public Const KEY_BSA055 As String = "MVD:BSA-055"
    Public Const KEY_BSA056 As String = "MVD:BSA-056"
    Public Const KEY_BSA067 As String = "MVD:BSA-067"
    Public Const KEY_BSA068 As String = "MVD:BSA-068"
    Public Const KEY_BSA069 As String = "MVD:BSA-069"
    Public Const KEY_BSA070 As String = "MVD:BSA-070"
    Public Const KEY_BSA071 As String = "MVD:BSA-071"
    Public Const KEY_BSA072 As String = "MVD:BSA-072"
    Public Const KEY_BSA086 As String = "MVD:BSA-086"
    Public Const KEY_BSA087 As String = "MVD:BSA-087"
    Public Const KEY_BSA088 As String = "MVD:BSA-088"
    Public Const KEY_BSA089 As String = "MVD:BSA-089"
    Public Const KEY_BSA090 As String = "MVD:BSA-090"
    Public Const KEY_BSA091 As String = "MVD:BSA-091"
    Public Const KEY_BSA092 As String = "MVD:BSA-092"
    ''' <summary>
    ''' Numbers above 099 need no padding and still take three digits, so every value in the group
    ''' has the same width: "MVD:BSA-101" is eleven characters, just like "MVD:BSA-007".
    ''' </summary>
    Public Const KEY_BSA101 As String = "MVD:BSA-101"
    Public Const KEY_BSA102 As String = "MVD:BSA-102"
    Public Const KEY_BSA103 As String = "MVD:BSA-103"
    Public Const KEY_BSA104 As String = "MVD:BSA-104"
    Public Const KEY_BSA105 As String = "MVD:BSA-105"
    Public Const KEY_BSA106 As String = "MVD:BSA-106"

    Public Const KEY_BSA112 As String = "MVD:BSA-112"
    Public Const KEY_BSA113 As String = "MVD:BSA-113"
    Public Const KEY_BSA114 As String = "MVD:BSA-114"
    Public Const KEY_BSA115 As String = "MVD:BSA-115"
    Public Const KEY_BSA116 As String = "MVD:BSA-116"
    Public Const KEY_BSA117 As String = "MVD:BSA-117"
    Public Const KEY_BSA118 As String = "MVD:BSA-118"
    Public Const KEY_BSA119 As String = "MVD:BSA-119"
    Public Const KEY_BSA120 As String = "MVD:BSA-120"
    Public Const KEY_BSA121 As String = "MVD:BSA-121"
    Public Const KEY_BSA122 As String = "MVD:BSA-122"
    Public Const KEY_BSA123 As String = "MVD:BSA-123"
    Public Const KEY_BSA124 As String = "MVD:BSA-124"
    Public Const KEY_BSA125 As String = "MVD:BSA-125"
    Public Const KEY_BSA126 As String = "MVD:BSA-126"
    Public Const KEY_BSA127 As String = "MVD:BSA-127"
    Public Const KEY_BSA128 As String = "MVD:BSA-128"
    Public Const KEY_BSA129 As String = "MVD:BSA-129"
    Public Const KEY_BSA130 As String = "MVD:BSA-130"
    Public Const KEY_BSA133 As String = "MVD:BSA-133"
    Public Const KEY_BSA134 As String = "MVD:BSA-134"
    Public Const KEY_BSA150 As String = "MVD:BSA-150"
    Public Const KEY_BSA151 As String = "MVD:BSA-151"
    Public Const KEY_BSA152 As String = "MVD:BSA-152"
    Public Const KEY_BSA155 As String = "MVD:BSA-155"
    Public Const KEY_BSA158 As String = "MVD:BSA-158"
    Public Const KEY_BSA159 As String = "MVD:BSA-159"
    Public Const KEY_BSA160 As String = "MVD:BSA-160"
    Public Const KEY_BSA161 As String = "MVD:BSA-161"
    Public Const KEY_BSA162 As String = "MVD:BSA-162"
    Public Const KEY_BSA163 As String = "MVD:BSA-163"
    Public Const KEY_BSA164 As String = "MVD:BSA-164"
    Public Const KEY_BSA165 As String = "MVD:BSA-165"
    Public Const KEY_BSA166 As String = "MVD:BSA-166"
    Public Const KEY_BSA167 As String = "MVD:BSA-167"
    Public Const KEY_BSA168 As String = "MVD:BSA-168"
    Public Const KEY_BSA169 As String = "MVD:BSA-169"
    Public Const KEY_BSA172 As String = "MVD:BSA-172"
    Public Const KEY_BSA174 As String = "MVD:BSA-174"
    Public Const KEY_BSA175 As String = "MVD:BSA-175"
    Public Const KEY_BSA177 As String = "MVD:BSA-177"
    Public Const KEY_BSA178 As String = "MVD:BSA-178"
    Public Const KEY_BSA179 As String = "MVD:BSA-179"
    Public Const KEY_BSA180 As String = "MVD:BSA-180"
    Public Const KEY_BSA181 As String = "MVD:BSA-181"
    Public Const KEY_BSA182 As String = "MVD:BSA-182"
    Public Const KEY_BSA183 As String = "MVD:BSA-183"
    Public Const KEY_BSA184 As String = "MVD:BSA-184"
    Public Const KEY_BSA185 As String = "MVD:BSA-185"
    Public Const KEY_BSA188 As String = "MVD:BSA-188"
    Public Const KEY_BSA189 As String = "MVD:BSA-189"
    Public Const KEY_BSA191 As String = "MVD:BSA-191"
    Public Const KEY_BSA192 As String = "MVD:BSA-192"
    Public Const KEY_BSA193 As String = "MVD:BSA-193"
    Public Const KEY_BSA194 As String = "MVD:BSA-194"
    Public Const KEY_BSA196 As String = "MVD:BSA-196"
    Public Const KEY_BSA197 As String = "MVD:BSA-197"
    Public Const KEY_BSA198 As String = "MVD:BSA-198"
    Public Const KEY_BSA199 As String = "MVD:BSA-199"
    Public Const KEY_BSA200 As String = "MVD:BSA-200"
    Public Const KEY_BSA201 As String = "MVD:BSA-201"
    Public Const KEY_BSA204 As String = "MVD:BSA-204"
    Public Const KEY_BSA205 As String = "MVD:BSA-205"
    Public Const KEY_BSA206 As String = "MVD:BSA-206"
    Public Const KEY_BSA207 As String = "MVD:BSA-207"
    Public Const KEY_BSA208 As String = "MVD:BSA-208"
    Public Const KEY_BSA209 As String = "MVD:BSA-209"
    Public Const KEY_BSA210 As String = "MVD:BSA-210"
    Public Const KEY_BSA211 As String = "MVD:BSA-211"
    Public Const KEY_BSA212 As String = "MVD:BSA-212"
    Public Const KEY_BSA214 As String = "MVD:BSA-214"
    Public Const KEY_BSA215 As String = "MVD:BSA-215"
    Public Const KEY_BSA217 As String = "MVD:BSA-217"
    Public Const KEY_BSA218 As String = "MVD:BSA-218"
    Public Const KEY_BSA219 As String = "MVD:BSA-219"
    Public Const KEY_BSA220 As String = "MVD:BSA-220"
    Public Const KEY_BSA221 As String = "MVD:BSA-221"
    Public Const KEY_BSA222 As String = "MVD:BSA-222"
    Public Const KEY_BSA223 As String = "MVD:BSA-223"
    Public Const KEY_BSA224 As String = "MVD:BSA-224"
    Public Const KEY_BSA225 As String = "MVD:BSA-225"
    Public Const KEY_BSA226 As String = "MVD:BSA-226"
    Public Const KEY_BSA227 As String = "MVD:BSA-227"
    Public Const KEY_BSA228 As String = "MVD:BSA-228"
    Public Const KEY_BSA229 As String = "MVD:BSA-229"
    Public Const KEY_BSA230 As String = "MVD:BSA-230"
    Public Const KEY_BSA231 As String = "MVD:BSA-231"
    Public Const KEY_BSA232 As String = "MVD:BSA-232"
    Public Const KEY_BSA233 As String = "MVD:BSA-233"
    Public Const KEY_BSA234 As String = "MVD:BSA-234"
    Public Const KEY_BSA235 As String = "MVD:BSA-235"
    Public Const KEY_BSA238 As String = "MVD:BSA-238"
    Public Const KEY_BSA239 As String = "MVD:BSA-239"
    Public Const KEY_BSA240 As String = "MVD:BSA-240"
    Public Const KEY_BSA241 As String = "MVD:BSA-241"
    Public Const KEY_BSA242 As String = "MVD:BSA-242"
    Public Const KEY_BSA243 As String = "MVD:BSA-243"
    Public Const KEY_BSA244 As String = "MVD:BSA-244"
    Public Const KEY_BSA245 As String = "MVD:BSA-245"
    Public Const KEY_BSA246 As String = "MVD:BSA-246"
    Public Const KEY_BSA247 As String = "MVD:BSA-247"
    ''' <summary>
    ''' From here the values grow in wider steps, such as 278 and then 280, 282 and so on by two.
    ''' The spacing exists only in the listed values; no code here checks or relies on it.
    ''' </summary>
    Public Const KEY_BSA278 As String = "MVD:BSA-278"

    Public Const KEY_BSA280 As String = "MVD:BSA-280"

    Public Const KEY_BSA282 As String = "MVD:BSA-282"

    Public Const KEY_BSA284 As String = "MVD:BSA-284"

    Public Const KEY_BSA286 As String = "MVD:BSA-286"

    Public Const KEY_BSA288 As String = "MVD:BSA-288"
    Public Const KEY_BSA290 As String = "MVD:BSA-290"
    Public Const KEY_BSA325 As String = "MVD:BSA-325"
    Public Const KEY_BSA327 As String = "MVD:BSA-327"
    Public Const KEY_BSA329 As String = "MVD:BSA-329"
    Public Const KEY_BSA331 As String = "MVD:BSA-331"

    Public Const KEY_BSA333 As String = "MVD:BSA-333"

    Public Const KEY_BSA420 As String = "MVD:BSA-420"

    ''' <summary>
    ''' The highest BSA number is 620, still three digits, so every BSA value keeps the
    ''' eleven-character form. A four-digit number would be the first to change that length.
    ''' </summary>
    Public Const KEY_BSA507 As String = "MVD:BSA-507"

    Public Const KEY_BSA517 As String = "MVD:BSA-517"

    Public Const KEY_BSA597 As String = "MVD:BSA-597"
    Public Const KEY_BSA598 As String = "MVD:BSA-598"

    Public Const KEY_BSA620 As String = "MVD:BSA-620"

End Class
#End Region 'BSA

#Region "VBL"
Partial Public Class LegacyIdentities

    ''' <summary>
    ''' The VBL group uses the same "MVD:&lt;group&gt;-&lt;number&gt;" form with a different
    ''' three-letter group. A caller can therefore split any key at the colon and the hyphen to get
    ''' "MVD", the group and the number. For KEY_VBL091 that gives "MVD", "VBL" and "091".
    ''' </summary>
    Public Const KEY_VBL091 As String = "MVD:VBL-091"

    Public Const KEY_VBL092 As String = "MVD:VBL-092"

    Public Const KEY_VBL109 As String = "MVD:VBL-109"

    Public Const KEY_VBL386 As String = "MVD:VBL-386"
    Public Const KEY_VBL392 As String = "MVD:VBL-392"

    Public Const KEY_VBL397 As String = "MVD:VBL-397"

    Public Const KEY_VBL553 As String = "MVD:VBL-553"

End Class
#End Region 'VBL

#Region "ICC"
Partial Public Class LegacyIdentities

    ''' <summary>
    ''' Numbers repeat across groups: 008 appears here and also in BSA and GSA. The number alone
    ''' therefore does not identify a key, and the group part is needed to tell KEY_ICC008 from
    ''' KEY_BSA008.
    ''' </summary>
    Public Const KEY_ICC008 As String = "MVD:ICC-008"
    Public Const KEY_ICC009 As String = "MVD:ICC-009"

    Public Const KEY_ICC012 As String = "MVD:ICC-012"
    Public Const KEY_ICC013 As String = "MVD:ICC-013"
    Public Const KEY_ICC014 As String = "MVD:ICC-014"

    Public Const KEY_ICC027 As String = "MVD:ICC-027"

    Public Const KEY_ICC031 As String = "MVD:ICC-031"

    Public Const KEY_ICC038 As String = "MVD:ICC-038"

    Public Const KEY_ICC051 As String = "MVD:ICC-051"

    ''' <summary>
    ''' Runs of consecutive numbers, such as 053 through 057, sit beside isolated ones. Each
    ''' constant is independent, so removing one from the middle of a run does not shift the values
    ''' of the others.
    ''' </summary>
    Public Const KEY_ICC053 As String = "MVD:ICC-053"
    Public Const KEY_ICC054 As String = "MVD:ICC-054"
    Public Const KEY_ICC055 As String = "MVD:ICC-055"
    Public Const KEY_ICC056 As String = "MVD:ICC-056"
    Public Const KEY_ICC057 As String = "MVD:ICC-057"

    Public Const KEY_ICC076 As String = "MVD:ICC-076"
    Public Const KEY_ICC124 As String = "MVD:ICC-124"

    Public Const KEY_ICC152 As String = "MVD:ICC-152"
    Public Const KEY_ICC153 As String = "MVD:ICC-153"
    Public Const KEY_ICC342 As String = "MVD:ICC-342"
    Public Const KEY_ICC343 As String = "MVD:ICC-343"

End Class
#End Region 'ICC

#Region "GSA"
Partial Public Class LegacyIdentities

    ''' <summary>
    ''' Every Partial Public Class block merges into the one LegacyIdentities class at compile time,
    ''' so each constant name must be unique across all groups. The group letters in each name keep,
    ''' for example, KEY_GSA009 apart from KEY_ICC009 and KEY_BSA009.
    ''' </summary>
    Public Const KEY_GSA008 As String = "MVD:GSA-008"
    Public Const KEY_GSA009 As String = "MVD:GSA-009"
    Public Const KEY_GSA010 As String = "MVD:GSA-010"
    Public Const KEY_GSA011 As String = "MVD:GSA-011"
    Public Const KEY_GSA013 As String = "MVD:GSA-013"
    Public Const KEY_GSA014 As String = "MVD:GSA-014"

    Public Const KEY_GSA017 As String = "MVD:GSA-017"
    Public Const KEY_GSA018 As String = "MVD:GSA-018"
    Public Const KEY_GSA019 As String = "MVD:GSA-019"
    Public Const KEY_GSA020 As String = "MVD:GSA-020"
    Public Const KEY_GSA021 As String = "MVD:GSA-021"
    Public Const KEY_GSA022 As String = "MVD:GSA-022"
    Public Const KEY_GSA023 As String = "MVD:GSA-023"
    Public Const KEY_GSA024 As String = "MVD:GSA-024"
    Public Const KEY_GSA025 As String = "MVD:GSA-025"

    Public Const KEY_GSA030 As String = "MVD:GSA-030"
    Public Const KEY_GSA031 As String = "MVD:GSA-031"
    Public Const KEY_GSA032 As String = "MVD:GSA-032"

    Public Const KEY_GSA037 As String = "MVD:GSA-037"

    Public Const KEY_GSA043 As String = "MVD:GSA-043"
    Public Const KEY_GSA044 As String = "MVD:GSA-044"

    Public Const KEY_GSA048 As String = "MVD:GSA-048"

    Public Const KEY_GSA050 As String = "MVD:GSA-050"
    Public Const KEY_GSA051 As String = "MVD:GSA-051"
    Public Const KEY_GSA052 As String = "MVD:GSA-052"
    Public Const KEY_GSA053 As String = "MVD:GSA-053"
    Public Const KEY_GSA054 As String = "MVD:GSA-054"

    Public Const KEY_GSA057 As String = "MVD:GSA-057"
    Public Const KEY_GSA058 As String = "MVD:GSA-058"
    Public Const KEY_GSA059 As String = "MVD:GSA-059"
    Public Const KEY_GSA060 As String = "MVD:GSA-060"
    Public Const KEY_GSA061 As String = "MVD:GSA-061"

    Public Const KEY_GSA063 As String = "MVD:GSA-063"
    Public Const KEY_GSA072 As String = "MVD:GSA-072"
    Public Const KEY_GSA073 As String = "MVD:GSA-073"
    Public Const KEY_GSA074 As String = "MVD:GSA-074"
    Public Const KEY_GSA075 As String = "MVD:GSA-075"
    Public Const KEY_GSA077 As String = "MVD:GSA-077"

    Public Const KEY_GSA078 As String = "MVD:GSA-078"

    Public Const KEY_GSA085 As String = "MVD:GSA-085"
    Public Const KEY_GSA086 As String = "MVD:GSA-086"
    Public Const KEY_GSA087 As String = "MVD:GSA-087"

    Public Const KEY_GSA089 As String = "MVD:GSA-089"
    Public Const KEY_GSA094 As String = "MVD:GSA-094"

    Public Const KEY_GSA105 As String = "MVD:GSA-105"
    Public Const KEY_GSA106 As String = "MVD:GSA-106"
    Public Const KEY_GSA107 As String = "MVD:GSA-107"

    Public Const KEY_GSA118 As String = "MVD:GSA-118"
    Public Const KEY_GSA119 As String = "MVD:GSA-119"
    Public Const KEY_GSA120 As String = "MVD:GSA-120"
    Public Const KEY_GSA127 As String = "MVD:GSA-127"
    Public Const KEY_GSA128 As String = "MVD:GSA-128"
    Public Const KEY_GSA139 As String = "MVD:GSA-139"

    Public Const KEY_GSA186 As String = "MVD:GSA-186"
    Public Const KEY_GSA187 As String = "MVD:GSA-187"
    ''' <summary>
    ''' Leading zeros are part of the text, and the fixed three-digit width makes ordinal order
    ''' match numeric order within a group. For example, "MVD:GSA-198" sorts after "MVD:GSA-087"
    ''' because '1' follows '0' at the first digit. Across groups, an ordinal sort orders by group
    ''' letters first.
    ''' </summary>
    Public Const KEY_GSA198 As String = "MVD:GSA-198"
    Public Const KEY_GSA202 As String = "MVD:GSA-202"
    Public Const KEY_GSA203 As String = "MVD:GSA-203"
    Public Const KEY_GSA205 As String = "MVD:GSA-205"
    Public Const KEY_GSA206 As String = "MVD:GSA-206"
    Public Const KEY_GSA208 As String = "MVD:GSA-208"
    Public Const KEY_GSA209 As String = "MVD:GSA-209"

End Class
#End Region 'GSA

#End Region 'Keys
