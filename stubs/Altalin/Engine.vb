' Stand-in for the Altalin BIM engine (host program, not in the repository): a design model of
' entity types, attribute types and entities that a caller puts in, and a linking model whose
' design-entity groups select entities by type and attribute values and add up their quantities.
Imports Altalin.BIM.Models.Design
Imports Altalin.BIM.Models.Design.Metadata
Imports Altalin.BIM.Engine.Models.Linking

Namespace Altalin.BIM.Engine
    ''' <summary>The host engine an extension is launched with.</summary>
    Public Class Engine
        Public Sub New(applicationDisplayName As String, designModel As DesignModel)
            Me.ApplicationDisplayName = applicationDisplayName
            Me.DesignModel = designModel
            Project = New LinkingModel(designModel)
        End Sub
        Public ReadOnly Property ApplicationDisplayName As String
        Public ReadOnly Property DesignModel As DesignModel
        Public ReadOnly Property Project As LinkingModel
    End Class
End Namespace

Namespace Altalin.BIM.WrapperAdapter.DesignModel.Data
    ''' <summary>The handles (IDs) of selected entities.</summary>
    Public Class EntityHandleReadonlyCollection
        Private ReadOnly _handles As List(Of String)
        Public Sub New(entityHandles As IEnumerable(Of String))
            _handles = entityHandles.ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _handles.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As String
            Get
                Return _handles(index)
            End Get
        End Property
    End Class
End Namespace

Namespace Altalin.BIM.Models.Design.Metadata
    Public Class AttributeType
        Public Sub New(id As String, name As String, category As Altalin.v5.Platform.Enumerations.AttributeCategory,
                       isNumeric As Boolean, Optional unitType As String = "", Optional unitName As String = "")
            Me.ID = id
            Me.Name = name
            Me.Category = category
            Me.IsNumeric = isNumeric
            Me.UnitType = unitType
            Me.UnitName = unitName
        End Sub
        Public ReadOnly Property ID As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Category As Altalin.v5.Platform.Enumerations.AttributeCategory
        Public ReadOnly Property IsNumeric As Boolean
        Public ReadOnly Property UnitType As String
        Public ReadOnly Property UnitName As String
        Public ReadOnly Property UnitSymbol As String
            Get
                Return Altalin.v5.Platform.Utilities.UnitConverter.GetUnitDefinition(UnitType, UnitName).UnitCode
            End Get
        End Property
    End Class

    Public Class EntityType
        Public Sub New(id As String, name As String)
            Me.ID = id
            Me.Name = name
        End Sub
        Public ReadOnly Property ID As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property AttributeTypeDictionary As New Dictionary(Of String, AttributeType)
        ''' <summary>The attribute a group of this type shows as its total.</summary>
        Public Property DefaultQuantityAttribute As AttributeType
    End Class
End Namespace

Namespace Altalin.BIM.Models.Design
    ''' <summary>An object of the model: its handle, entity type and attribute values.</summary>
    Public Class Entity
        Public Sub New(handle As String, entityTypeID As String)
            Me.Handle = handle
            Me.EntityTypeID = entityTypeID
        End Sub
        Public ReadOnly Property Handle As String
        Public ReadOnly Property EntityTypeID As String
        Public ReadOnly Property Values As New Dictionary(Of String, Object)
    End Class

    Public Class DesignModel
        Public Sub New(applicationName As String, modelName As String)
            Me.ApplicationName = applicationName
            Me.ModelName = modelName
        End Sub
        ''' <summary>The name of the design application the model comes from.</summary>
        Public ReadOnly Property ApplicationName As String
        Public ReadOnly Property ModelName As String
        ''' <summary>Entity types by ID.</summary>
        Public ReadOnly Property EntityTypeDictionary As New SortedList
        Public ReadOnly Property Entities As New List(Of Entity)

        ''' <summary>The attribute types every entity type has, by ID.</summary>
        Public ReadOnly Property CommonAttributeCollection As SortedDictionary(Of String, AttributeType)
            Get
                Dim result As New SortedDictionary(Of String, AttributeType)
                Dim types = EntityTypeDictionary.Values.Cast(Of EntityType)().ToList()
                If types.Count = 0 Then Return result
                For Each a In types(0).AttributeTypeDictionary.Values
                    If types.All(Function(t) t.AttributeTypeDictionary.ContainsKey(a.ID)) Then result.Add(a.ID, a)
                Next
                Return result
            End Get
        End Property

        Public Function GetEntityType(id As String) As EntityType
            Return DirectCast(EntityTypeDictionary(id), EntityType)
        End Function

        Public Function GetEntitySelection(entityTypeID As String) As Altalin.BIM.WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection
            Return New Altalin.BIM.WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection(
                From e In Entities Where e.EntityTypeID = entityTypeID Select e.Handle)
        End Function
    End Class
End Namespace

Namespace Altalin.BIM.Engine.Models.Linking
    ''' <summary>Selects the entities whose attribute has the given value.</summary>
    Public Class TemporaryDesignEntitySelectionCriterion
        Public Sub New(attributeID As String, value As Object)
            Me.AttributeID = attributeID
            Me.Value = value
        End Sub
        Public ReadOnly Property AttributeID As String
        Public ReadOnly Property Value As Object
        Public Function ValueAsString(attributeType As AttributeType) As String
            Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
        End Function
        Public Function Matches(e As Entity) As Boolean
            Dim v As Object = Nothing
            Return e.Values.TryGetValue(AttributeID, v) AndAlso Object.Equals(v, Value)
        End Function
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, TemporaryDesignEntitySelectionCriterion)
            Return o IsNot Nothing AndAlso o.AttributeID = AttributeID AndAlso Object.Equals(o.Value, Value)
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return If(AttributeID, "").GetHashCode()
        End Function
    End Class

    ''' <summary>An entity type and the criteria all selected entities meet.</summary>
    Public Class DesignEntitySelectionRule
        Public Property EntityID As String
        Public Property EntityName As String
        Public ReadOnly Property EntitySelectionCriteria As New List(Of TemporaryDesignEntitySelectionCriterion)
    End Class

    ''' <summary>A group made for one calculation (a copy of a group, or one part of a split).</summary>
    Public Class TemporaryDesignEntityGroup
        ''' <summary>The linking model the group was copied or split from, if any.</summary>
        Protected Project As LinkingModel
        Public ReadOnly Property DesignEntitySelectionRule As New DesignEntitySelectionRule
        Public Property DefaultAttributeID As String

        Public ReadOnly Property DesignEntityCount As Integer
            Get
                Return If(Project Is Nothing, 0, Project.SelectEntities(DesignEntitySelectionRule).Count)
            End Get
        End Property

        Public Overloads ReadOnly Property DefaultAttribute(project As LinkingModel) As AttributeType
            Get
                Dim t = TryCast(project.DesignModel.EntityTypeDictionary(If(DesignEntitySelectionRule.EntityID, "")), EntityType)
                Dim a As AttributeType = Nothing
                If t IsNot Nothing AndAlso DefaultAttributeID IsNot Nothing Then t.AttributeTypeDictionary.TryGetValue(DefaultAttributeID, a)
                Return a
            End Get
        End Property

        Public Overloads Function DefaultAttributeQuantity(project As LinkingModel) As Double
            Return QuantityCalculator.Sum(project.SelectEntities(DesignEntitySelectionRule), DefaultAttributeID)
        End Function

        ''' <summary>The quantity with up to two decimals and the unit, e.g. "34.5 m2".</summary>
        Public Overloads Function DefaultAttributeQuantityAsString(project As LinkingModel) As String
            Dim a = DefaultAttribute(project)
            Dim q = DefaultAttributeQuantity(project).ToString("0.##", Globalization.CultureInfo.InvariantCulture)
            Return If(a Is Nothing OrElse a.UnitSymbol = "", q, q & " " & a.UnitSymbol)
        End Function

        ''' <summary>
        ''' One group per value the attribute takes among the selected entities, in value order, each
        ''' with the criteria of this group plus that value. Entities without the attribute are in
        ''' none of them. The stand-in does not use <paramref name="vFlag"/>.
        ''' </summary>
        Public Function Split(attributeID As String, vFlag As Boolean, project As LinkingModel) As TemporaryDesignEntityGroupCollection
            Dim result As New TemporaryDesignEntityGroupCollection
            Dim values = project.SelectEntities(DesignEntitySelectionRule).Where(Function(e) e.Values.ContainsKey(attributeID)) _
                .Select(Function(e) e.Values(attributeID)).Distinct().OrderBy(Function(v) Convert.ToString(v))
            For Each v In values
                Dim g = Copy(project)
                g.DesignEntitySelectionRule.EntitySelectionCriteria.Add(New TemporaryDesignEntitySelectionCriterion(attributeID, v))
                result.Add(g)
            Next
            Return result
        End Function

        ''' <summary>The prefix and the criteria values joined by the separator, e.g. "Level 1".</summary>
        Public Function GeneratedName(prefix As String, separator As String, valuesOnly As Boolean, project As LinkingModel) As String
            Return prefix & String.Join(separator, DesignEntitySelectionRule.EntitySelectionCriteria.Select(Function(c) c.ValueAsString(Nothing)))
        End Function

        ''' <summary>Same criteria, and the same entity type unless <paramref name="ignoreEntityType"/>.</summary>
        Public Overloads Function Equals(other As TemporaryDesignEntityGroup, ignoreEntityType As Boolean) As Boolean
            If other Is Nothing Then Return False
            If Not ignoreEntityType AndAlso other.DesignEntitySelectionRule.EntityID <> DesignEntitySelectionRule.EntityID Then Return False
            Return other.DesignEntitySelectionRule.EntitySelectionCriteria.SequenceEqual(DesignEntitySelectionRule.EntitySelectionCriteria)
        End Function

        Protected Function Copy(project As LinkingModel) As TemporaryDesignEntityGroup
            Dim g As New TemporaryDesignEntityGroup With {.Project = project, .DefaultAttributeID = DefaultAttributeID}
            g.DesignEntitySelectionRule.EntityID = DesignEntitySelectionRule.EntityID
            g.DesignEntitySelectionRule.EntityName = DesignEntitySelectionRule.EntityName
            g.DesignEntitySelectionRule.EntitySelectionCriteria.AddRange(DesignEntitySelectionRule.EntitySelectionCriteria)
            Return g
        End Function
    End Class

    Public Class TemporaryDesignEntityGroupCollection
        Inherits List(Of TemporaryDesignEntityGroup)
        Public Overloads Function Contains(group As TemporaryDesignEntityGroup, ignoreEntityType As Boolean) As Boolean
            Return Me.Any(Function(g) g.Equals(group, ignoreEntityType))
        End Function
    End Class

    ''' <summary>A named group of the active rule set.</summary>
    Public Class DesignEntityGroup
        Inherits TemporaryDesignEntityGroup
        Public Sub New(project As LinkingModel, key As String, name As String, entityType As EntityType)
            Me.Project = project
            Me.Key = key
            Me.Name = name
            DesignEntitySelectionRule.EntityID = entityType.ID
            DesignEntitySelectionRule.EntityName = entityType.Name
            DefaultAttributeID = entityType.DefaultQuantityAttribute?.ID
        End Sub
        Public ReadOnly Property Key As String
        Public Property Name As String
        Public Property Description As String
        Public Property UserFlag As Altalin.v5.Platform.Enumerations.UserFlag

        Public Overloads ReadOnly Property DefaultAttribute As AttributeType
            Get
                Return DefaultAttribute(Project)
            End Get
        End Property
        Public Overloads Function DefaultAttributeQuantity() As Double
            Return DefaultAttributeQuantity(Project)
        End Function
        Public Overloads Function DefaultAttributeQuantityAsString() As String
            Return DefaultAttributeQuantityAsString(Project)
        End Function
        Public Function GetTemporaryCopy(withCriteria As Boolean) As TemporaryDesignEntityGroup
            Dim g = Copy(Project)
            If Not withCriteria Then g.DesignEntitySelectionRule.EntitySelectionCriteria.Clear()
            Return g
        End Function
    End Class

    Public Class DesignEntityGroupDictionary
        Inherits Dictionary(Of String, DesignEntityGroup)
        Public ReadOnly Property LiveValues As IEnumerable(Of DesignEntityGroup)
            Get
                Return Values
            End Get
        End Property
        Public Overloads Sub Add(group As DesignEntityGroup)
            Add(group.Key, group)
        End Sub
    End Class

    Public Class RuleSet
        Public ReadOnly Property DesignEntityGroupDictionary As New DesignEntityGroupDictionary
    End Class

    ''' <summary>The project: the rule sets over a design model.</summary>
    Public Class LinkingModel
        Public Sub New(designModel As DesignModel)
            Me.DesignModel = designModel
        End Sub
        Public ReadOnly Property DesignModel As DesignModel
        Public ReadOnly Property ActiveRuleSet As New RuleSet

        Public Function SelectEntities(rule As DesignEntitySelectionRule) As List(Of Entity)
            Return DesignModel.Entities.Where(Function(e) e.EntityTypeID = rule.EntityID AndAlso
                                                  rule.EntitySelectionCriteria.All(Function(c) c.Matches(e))).ToList()
        End Function

        Public Function GetEntitySelection(rule As DesignEntitySelectionRule) As Altalin.BIM.WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection
            Return New Altalin.BIM.WrapperAdapter.DesignModel.Data.EntityHandleReadonlyCollection(SelectEntities(rule).Select(Function(e) e.Handle))
        End Function
    End Class

    Public Class QuantityResult
        Public Property Quantity As Double
    End Class

    Public NotInheritable Class QuantityCalculator
        ''' <summary>The entity count for "COUNT", else the sum of the attribute's numeric values.</summary>
        Friend Shared Function Sum(entities As List(Of Entity), attributeID As String) As Double
            If attributeID = "COUNT" Then Return entities.Count
            Dim total As Double = 0
            For Each e In entities
                Dim v As Object = Nothing
                If attributeID IsNot Nothing AndAlso e.Values.TryGetValue(attributeID, v) AndAlso TypeOf v IsNot String Then total += Convert.ToDouble(v)
            Next
            Return total
        End Function

        ''' <summary>The group's quantity of the attribute; values are held in the unit asked for.</summary>
        Public Shared Function CalculateDesignEntityGroupQuantity(group As DesignEntityGroup, attributeID As String, filterAttributeID As String,
                                                                  filterValue As String, unit As Altalin.v5.Platform.Utilities.UnitDefinition,
                                                                  project As LinkingModel) As QuantityResult
            Return New QuantityResult With {.Quantity = Sum(project.SelectEntities(group.DesignEntitySelectionRule), attributeID)}
        End Function
    End Class
End Namespace
