' Adds IFC2x3 inverse attributes to a model as extra columns on entity tables that already exist.
' AddInverseColumns walks a map from an entity name to its inverse attributes, taken from
' Tables.GetInverseDictionary. For each InverseItem, it adds a column to that entity's table. The
' column's identity is built from the base entity and the inverse attribute name, and it is linked
' to the attribute on the other entity that holds the original reference. InverseItem is a
' read-only record carrying those three names and a list flag. The whole step is skipped when the
' rule filter turns off the Inverse rule.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.DC

Namespace simplebim.Developer.Core.Libraries.IFC2x3

Public Class Inverse

    Private Sub New()
        ' This class cannot be instantiated.
    End Sub

    Public Shared Sub AddInverseColumns(ByVal model As Model)

        ' When the Inverse rule is filtered out, the model is left unchanged.
        If Not RuleFilter.ShouldExecuteRule(RuleFilter.Identification.Inverse) Then Return

        ' ######################
        ' ## Add inverse attributes as new columns
        ' ######################

        ' Inverse classification
        Dim inverseClassification As NamedClassification = Classifications.GetExpressInverseClassification(model)
        ' Both classifications are attached to every column this method adds, so inverse columns
        ' can be picked out later by classification.
        Dim inverseAttributeClassification As SemanticClassification = DC.Classifications.GetClassificationIdentity(ApplicationIdentifier.INVERSES, model)
        ' Pairs of base entity and inverse entity with corresponding inverse attribute on the base entity
        Dim inverseDictionary As Dictionary(Of String, Dictionary(Of String, InverseItem)) = Tables.GetInverseDictionary

        For Each inverseDictionaryRecord As KeyValuePair(Of String, Dictionary(Of String, InverseItem)) In inverseDictionary
            Dim inverseEntityKey As String = inverseDictionaryRecord.Key
            ' The outer key names the entity whose table gets the columns. Entities without a
            ' registered table are passed over, because only entities with attributes have one.
            Dim tableKey As String = Identities.GetEntityIdentityKey(inverseEntityKey)


            ' Check if the table is registered in the model (i.e.: if the corresponding entity contains attributes)
            If model.Tables.Contains(tableKey) Then

                Dim funcTable As Table = model.Tables(tableKey)
                ' The inner keys are the inverse attribute names, which become column names on the
                ' base entity.
                Dim inverseItemDictionary As Dictionary(Of String, InverseItem) = inverseDictionaryRecord.Value

                ' Process all inverse attributes
                For Each inverseItemRecord As KeyValuePair(Of String, InverseItem) In inverseItemDictionary

                    Dim inverseItem As InverseItem
                    Dim inverseColumnAttributeName As String = inverseItemRecord.Key
                    inverseItem = inverseItemRecord.Value

                    Dim baseEntityName As String = inverseItem.BaseEntity
                    Dim inverseEntityName As String = inverseItem.InverseEntity
                    Dim inverseAttributeBaseEntityName As String = inverseItem.AttributeOnInverseEntity

                    ' The code treats these lookups as possibly returning Nothing; only the
                    ' hierarchy result is checked before use.
                    Dim inheritanceHierarchy As ClassificationBase = model.Cube.Classifications(Classifications.GetInheritanceHierarchyKey(inverseEntityName))
                    Dim entityItemIdentity As IdentityBase = model.Cube.Identities(Identities.GetEntityIdentityKey(inverseEntityName))
                    Dim inverseAttributeItemIdentity As IdentityBase = model.Cube.Identities(Identities.GetAttributeIdentityKey(inverseEntityName, inverseAttributeBaseEntityName))
                    Dim inverseColumnIdentity As SemanticIdentity = Identities.GetAttributeIdentity(baseEntityName, inverseColumnAttributeName, "", model)

                    Dim funcColumn As ColumnBase
                    ' When the inverse entity has a registered inheritance hierarchy, the column
                    ' targets that hierarchy. Otherwise it falls back to the single entity
                    ' identity. In both cases the third argument ties the column to the original
                    ' attribute on the inverse side.
                    If inheritanceHierarchy IsNot Nothing Then
                        funcColumn = funcTable.Columns.Add(inverseColumnIdentity, inheritanceHierarchy, inverseAttributeItemIdentity)
                    Else
                        funcColumn = funcTable.Columns.Add(inverseColumnIdentity, entityItemIdentity, inverseAttributeItemIdentity)
                    End If
                    funcColumn.Classifications.Add(inverseClassification)
                    funcColumn.Classifications.Add(inverseAttributeClassification)

                Next inverseItemRecord

            End If


        Next inverseDictionaryRecord

    End Sub

End Class

''' <summary>
''' Describes one inverse attribute. Values are fixed by the constructor and only readable
''' afterwards.
''' </summary>
Public Class InverseItem

    ''' <summary>
    ''' Arguments are stored as given without checks, so Nothing or empty names pass straight
    ''' through to the properties.
    ''' </summary>
    Public Sub New(ByVal BaseEntity As String, ByVal InverseEntity As String, ByVal AttributeOnInverseEntity As String, ByVal IsList As Boolean)

        m_BaseEntity = BaseEntity
        m_InverseEntity = InverseEntity
        m_AttributeOnInverseEntity = AttributeOnInverseEntity
        m_IsList = IsList

    End Sub

    ' The base entity, which has an inverse attribute
    Private m_BaseEntity As String

    Public ReadOnly Property BaseEntity() As String
        Get
            Return m_BaseEntity
        End Get
    End Property

    ' The entity on the inverse side, which holds the original attribute 
    Private m_InverseEntity As String

    Public ReadOnly Property InverseEntity() As String
        Get
            Return m_InverseEntity
        End Get
    End Property

    ' The attribute name on the entity on the inverse side, holding the original attribute 
    Private m_AttributeOnInverseEntity As String

    Public ReadOnly Property AttributeOnInverseEntity() As String
        Get
            Return m_AttributeOnInverseEntity
        End Get
    End Property

    ' Whether the inverse attribute is a list
    Private m_IsList As Boolean

    Public ReadOnly Property IsList() As Boolean
        Get
            Return m_IsList
        End Get
    End Property

End Class

End Namespace
