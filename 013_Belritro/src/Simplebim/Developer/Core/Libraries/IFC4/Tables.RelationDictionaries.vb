' Builds lookup tables for IFC4 inverse-attribute relations, and each call returns newly built
' dictionaries. One function converts the IFC2x3 inverse table into IFC4 InverseItem values and
' keeps its two-level keying: an outer key, then an attribute key. The other two return fixed
' string maps over the same 42 relation keys. One map gives the related entity and the other gives
' the relating attribute, so a caller can read both sides of a relation with one key. When the
' caller passes True, Ifc2x3Merge adds further entries to either fixed map.
Option Strict Off
Option Explicit On

Namespace Simplebim.Developer.Core.Libraries.IFC4
    Partial Public Class Tables


        ''' <summary>
        ''' Attribute relation that can be of any attribute with Schema.EntityAttributeType.Inverse type
        ''' contains the reference in (key) value in (value)
        ''' </summary>
        Public Shared Function GetIfc2x3InverseDictionary() As Dictionary(Of String, Dictionary(Of String, InverseItem))

            ' For name and type of inverse attribute you need to use Inverse table of Schema
            ' For index of inverse attribute rule you need to use AttsInv table of Schema

            Dim r As New Dictionary(Of String, Dictionary(Of String, InverseItem))
            ' This variable is reused, but a new dictionary is assigned to it on every outer pass.
            ' Each outer key therefore gets its own inner dictionary.
            Dim newdico As Dictionary(Of String, InverseItem)
            For Each dicos As KeyValuePair(Of String, Dictionary(Of String, Global.Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.InverseItem)) In Global.Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Tables.GetInverseDictionary()
                newdico = New Dictionary(Of String, InverseItem)
                ' The inner dictionary is stored before it is filled. This works because the
                ' stored value is the same object that the inner loop then adds to. Duplicate
                ' outer keys cannot occur because the source is itself a dictionary.
                r.Add(dicos.Key, newdico)
                For Each item As KeyValuePair(Of String, Global.Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.InverseItem) In dicos.Value
                    ' Each IFC2x3 item is passed to the IFC4 InverseItem constructor to build a
                    ' new object. The inner keys are carried over unchanged.
                    newdico.Add(item.Key, New InverseItem(item.Value))
                Next
            Next
            ' The outer and inner dictionaries are created on every call, so a caller can add or
            ' remove entries without affecting later calls.
            Return r
        End Function


        ''' <summary>
        ''' (EntityInverseKey, EntityName) relation which for each attribute relation (key) shows the related entity (value) 
        ''' </summary>
        Public Shared Function GetRelRelatedDictionary(includeDeletedIfc2X3Attributes As Boolean) As Dictionary(Of String, String)
            ' Every key in the fixed rows is distinct, and Dictionary.Add throws ArgumentException
            ' on a repeated key. A new row that reuses an existing key would therefore fail each
            ' time this function runs. Values may repeat; for example, RelationKey02 through
            ' RelationKey08 all give RelatedEntity02.
            Dim r As New Dictionary(Of String, String)
            r.Add("RelationKey01", "RelatedEntity01")
            r.Add("RelationKey02", "RelatedEntity02")
            r.Add("RelationKey03", "RelatedEntity02")
            r.Add("RelationKey04", "RelatedEntity02")
            r.Add("RelationKey05", "RelatedEntity02")
            r.Add("RelationKey06", "RelatedEntity02")
            r.Add("RelationKey07", "RelatedEntity02")
            r.Add("RelationKey08", "RelatedEntity02")
            r.Add("RelationKey09", "RelatedEntity03")
            r.Add("RelationKey10", "RelatedEntity03")
            r.Add("RelationKey11", "RelatedEntity03")
            r.Add("RelationKey12", "RelatedEntity03")
            r.Add("RelationKey13", "RelatedEntity03")
            r.Add("RelationKey14", "RelatedEntity03")
            r.Add("RelationKey15", "RelatedEntity04")
            r.Add("RelationKey16", "RelatedEntity04")
            r.Add("RelationKey17", "RelatedEntity05")
            r.Add("RelationKey18", "RelatedEntity06")
            r.Add("RelationKey19", "RelatedEntity07")
            r.Add("RelationKey20", "RelatedEntity08")
            r.Add("RelationKey21", "RelatedEntity08")
            r.Add("RelationKey22", "RelatedEntity04")
            r.Add("RelationKey23", "RelatedEntity09")
            r.Add("RelationKey24", "RelatedEntity10")
            r.Add("RelationKey25", "RelatedEntity11")
            r.Add("RelationKey26", "RelatedEntity12")
            r.Add("RelationKey27", "RelatedEntity13")
            r.Add("RelationKey28", "RelatedEntity14")
            r.Add("RelationKey29", "RelatedEntity15")
            r.Add("RelationKey30", "RelatedEntity16")
            r.Add("RelationKey31", "RelatedEntity17")
            r.Add("RelationKey32", "RelatedEntity18")
            r.Add("RelationKey33", "RelatedEntity19")
            r.Add("RelationKey34", "RelatedEntity20")
            r.Add("RelationKey35", "RelatedEntity21")
            r.Add("RelationKey36", "RelatedEntity22")
            r.Add("RelationKey37", "RelatedEntity23")
            r.Add("RelationKey38", "RelatedEntity24")
            r.Add("RelationKey39", "RelatedEntity25")
            r.Add("RelationKey40", "RelatedEntity25")
            r.Add("RelationKey41", "RelatedEntity25")
            r.Add("RelationKey42", "RelatedEntity26")
            ' Deleted in Ifc4
            If includeDeletedIfc2X3Attributes Then
                ' This runs only when the flag is True, and only after all fixed rows are in
                ' place. With False, the result holds exactly the 42 fixed rows.
                Ifc2x3Merge.AddDeletedToRelRelatedDictionary(r)
            End If
            Return r
        End Function


        ''' <summary>
        ''' (EntityName, EntityInverseKey) relation which for each entity (key) shows the used attribute (value) 
        ''' </summary>
        Public Shared Function GetRelRelatingDictionary(includeDeletedIfc2X3Attributes As Boolean) As Dictionary(Of String, String)
            ' The key set and order match GetRelRelatedDictionary, so the two tables can be read
            ' together. For example, RelationKey15 gives RelatedEntity04 there and
            ' RelatingAttribute14 here. RelationKey22 gives the same pair. Keys here are relation
            ' keys, not entity names.
            Dim r As New Dictionary(Of String, String)
            r.Add("RelationKey01", "RelatingAttribute01")
            r.Add("RelationKey02", "RelatingAttribute02")
            r.Add("RelationKey03", "RelatingAttribute03")
            r.Add("RelationKey04", "RelatingAttribute04")
            ' Several keys share a relating attribute. Here RelationKey04 and RelationKey05 both
            ' give RelatingAttribute04, while the related table maps both to RelatedEntity02.
            r.Add("RelationKey05", "RelatingAttribute04")
            r.Add("RelationKey06", "RelatingAttribute05")
            r.Add("RelationKey07", "RelatingAttribute06")
            r.Add("RelationKey08", "RelatingAttribute07")
            r.Add("RelationKey09", "RelatingAttribute08")
            r.Add("RelationKey10", "RelatingAttribute09")
            r.Add("RelationKey11", "RelatingAttribute10")
            r.Add("RelationKey12", "RelatingAttribute11")
            r.Add("RelationKey13", "RelatingAttribute12")
            r.Add("RelationKey14", "RelatingAttribute13")
            r.Add("RelationKey15", "RelatingAttribute14")
            r.Add("RelationKey16", "RelatingAttribute14")
            r.Add("RelationKey17", "RelatingAttribute15")
            r.Add("RelationKey18", "RelatingAttribute16")
            r.Add("RelationKey19", "RelatingAttribute17")
            r.Add("RelationKey20", "RelatingAttribute18")
            r.Add("RelationKey21", "RelatingAttribute18")
            r.Add("RelationKey22", "RelatingAttribute14")
            r.Add("RelationKey23", "RelatingAttribute19")
            r.Add("RelationKey24", "RelatingAttribute20")
            r.Add("RelationKey25", "RelatingAttribute21")
            r.Add("RelationKey26", "RelatingAttribute22")
            r.Add("RelationKey27", "RelatingAttribute23")
            r.Add("RelationKey28", "RelatingAttribute24")
            r.Add("RelationKey29", "RelatingAttribute25")
            r.Add("RelationKey30", "RelatingAttribute26")
            r.Add("RelationKey31", "RelatingAttribute27")
            r.Add("RelationKey32", "RelatingAttribute28")
            r.Add("RelationKey33", "RelatingAttribute29")
            r.Add("RelationKey34", "RelatingAttribute30")
            r.Add("RelationKey35", "RelatingAttribute31")
            r.Add("RelationKey36", "RelatingAttribute32")
            r.Add("RelationKey37", "RelatingAttribute33")
            r.Add("RelationKey38", "RelatingAttribute34")
            r.Add("RelationKey39", "RelatingAttribute35")
            r.Add("RelationKey40", "RelatingAttribute35")
            r.Add("RelationKey41", "RelatingAttribute35")
            r.Add("RelationKey42", "RelatingAttribute36")
            ' Deleted in Ifc4
            If includeDeletedIfc2X3Attributes Then
                ' The flag works the same way as in GetRelRelatedDictionary. Callers that read
                ' both tables with one key should pass the same value to both calls, so the fixed
                ' rows line up.
                Ifc2x3Merge.AddDeletedToRelRelatingDictionary(r)
            End If
            ' The dictionary is built on each call, so changes made by one caller do not reach
            ' another.
            Return r
        End Function
    End Class
End Namespace
