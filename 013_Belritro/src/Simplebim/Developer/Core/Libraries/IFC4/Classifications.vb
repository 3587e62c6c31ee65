Imports DC = Belritro.Simplebim.Developer.Core.DataCube
Imports DCI = Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports DCP = Belritro.Simplebim.Developer.Core.DataCube.Properties
Imports DCM = Belritro.Simplebim.Developer.Core.Math
Imports DCA = Belritro.Simplebim.Developer.Core.Application
Imports IFC2X3 = Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports DCD = Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4


    Partial Public Class Classifications

#Region "Constants"

        ''' <summary> Top level of a model hierarchy. </summary>
        Public Const IFC_MODELHIERARCHY_KEY As String = "IFC:C:MH:{0}"

        ''' <summary> Top level of a model hierarchy. </summary>
        Public Const IFC_MODELHIERARCHY_ROOT_KEY As String = "IFC:C:MH"

        ''' <summary> Top level of an inheritance hierarchy. </summary>
        Public Const IFC_INHERITANCEHIERARCHY_ROOT_KEY As String = "IFC:C:IH"

        ''' <summary> A single level of an inheritance hierarchy with a given name. </summary>
        Public Const IFC_INHERITANCEHIERARCHY_KEY As String = "IFC:C:IH:{0}"

        ''' <summary> Top level of a type hierarchy. </summary>
        Public Const IFC_TYPEHIERARCHY_KEY As String = "IFC:C:TH:{0}"

        ''' <summary> 3 levels of a type hierarchy with given types. </summary>
        Public Const IFC_TYPEHIERARCHYNAME_KEY As String = "IFC:C:TH:{0}:{1}"

        ''' <summary> 4 levels of a type hierarchy with given types. The 4th level is SubType. </summary>
        Public Const IFC_TYPEHIERARCHYNAMEWITHSUBTYPE_KEY As String = "IFC:C:TH:{0}:{1}:{2}"


        ''' <summary> Key for groups collection </summary>
        Public Const KEY_GROUPS_GROUP As String = "IFC:GROUPS:GROUP"

        ''' <summary> Key for assets collection </summary>
        Public Const KEY_GROUPS_ASSET As String = "IFC:GROUPS:ASSET"

        ''' <summary> Key for inventory collection </summary>
        Public Const KEY_GROUPS_INVENTORY As String = "IFC:GROUPS:INVENTORY"

        ''' <summary> Key for systems collection </summary>
        Public Const KEY_GROUPS_SYSTEM As String = "IFC:GROUPS:SYSTEM"

        ''' <summary> Key for systems collection </summary>
        Public Const KEY_GROUPS_BUILDINGSYSTEM As String = "IFC:GROUPS:BUILDINGSYSTEM"

        ''' <summary> Key for systems collection </summary>
        Public Const KEY_GROUPS_DISTRIBUTIONSYSTEM As String = "IFC:GROUPS:DISTRIBUTIONSYSTEM"

        ''' <summary> Key for systems collection </summary>
        Public Const KEY_GROUPS_DISTRIBUTIONCIRCUIT As String = "IFC:GROUPS:DISTRIBUTIONCIRCUIT"

        ''' <summary> Key for zones collection </summary>
        Public Const KEY_GROUPS_ZONE As String = "IFC:GROUPS:ZONE"

        ''' <summary> Key for local types collection </summary>
        Public Const KEY_GROUPS_TYPE As String = "IFC:GROUPS:TYPE"

        ''' <summary> Key for local types collection </summary>
        Public Const KEY_GROUPS_TYPE_CATEGORY_INSTANCE As String = "IFC:GROUPS:TYPE:{0}"

        ''' <summary> Key for local types collection </summary>
        Public Const KEY_GROUPS_TYPE_CATEGORY_TYPE As String = "IFC:GROUPS:TYPE:{0}:{1}"

        ''' <summary> Key for local types collection </summary>
        Public Const KEY_GROUPS_TYPE_CATEGORY_PREDEFINED As String = "IFC:GROUPS:TYPE:{0}:{1}:{2}"

#End Region 'Constants

#Region "Constructors"

        ''' <summary>
        ''' The constructor is private so the class is used only through its shared members and
        ''' constants.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region 'Constructors

#Region "Methods"

        ''' <summary> The root key for the model hierarchy classification. </summary>
        Public Shared Function GetModelHierarchyRootKey() As String
            ' This literal equals IFC_MODELHIERARCHY_ROOT_KEY without referencing it, so a change
            ' to either must be made to both.
            Return "IFC:C:MH"
        End Function


        ''' <summary> The key for the model hierarchy classification based on the given item. </summary>
        Public Shared Function GetModelHierarchyKey(ByVal item As String) As String
            ' The key is upper-cased but the item is not, so "wall" and "Wall" both give
            ' "IFC:C:MH:WALL". A Nothing item throws here.
            Return String.Format("IFC:C:MH:{0}", item.ToUpper)
        End Function

        ''' <summary>
        ''' Adds a model hierarchy classification whose key comes from GetModelHierarchyKey, while
        ''' the item is stored with its original casing. Items that differ only in case therefore
        ''' share one key.
        ''' </summary>
        Private Shared Function AddPrimaryClassification(cube As DataCube.Cube, item As String, name As String, parent As DCI.SemanticClassification) As DCI.SemanticClassification
            ' The identification source is looked up from the same cube that receives the
            ' classification.
            Return cube.Classifications.Add(GetModelHierarchyKey(item), item, name, DCD.Identities.GetBsiIdentificationSource(cube), parent)
        End Function


#End Region 'Methods

    End Class


End Namespace
