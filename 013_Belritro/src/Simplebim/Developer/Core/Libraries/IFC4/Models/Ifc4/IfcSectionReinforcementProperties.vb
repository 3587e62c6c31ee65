Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' IfcSectionReinforcementProperties specifies the cross-sectional reinforcement properties which are defined in a longitudinal direction on a member's axis for the cross-sectional properties.
''' </summary>
Public Class IfcSectionReinforcementProperties
    Inherits IfcPreDefinedProperties

    ''' <summary>Instantiate IfcSectionReinforcementProperties wrapper using data from a Row, usually supplied by a instance IfcSectionReinforcementProperties component</summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>Instantiate IfcSectionReinforcementProperties wrapper using default values, used to create new instance of component IfcSectionReinforcementProperties</summary>
    Public Sub New(model As Model)
        ' True only selects the base constructor that takes no row; the table is bound below.
        MyBase.New(True)

        Dim table As Table = model.Tables(TableNames.IfcSectionReinforcementProperties)
        SetTable(table, False)
    End Sub

    'region Properties

    ''' <summary>
    ''' To give the longitudinal location along the center curve when the reinforcement starts
    ''' </summary>
    Public Property [LongitudinalStartPosition] As Double?
        Get
            Return GetMeasureValue(AttributeNames.LongitudinalStartPosition)
        End Get
        Set(value As Double?)
            ' No check keeps the start at or before LongitudinalEndPosition; each position is
            ' written independently.
            SetMeasureValueIfChanged(AttributeNames.LongitudinalStartPosition, value)
        End Set
    End Property

    ''' <summary>
    ''' To give the longitudinal location along the center curve where the reinforcement ends
    ''' </summary>
    Public Property [LongitudinalEndPosition] As Double?
        Get
            Return GetMeasureValue(AttributeNames.LongitudinalEndPosition)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(AttributeNames.LongitudinalEndPosition, value)
        End Set
    End Property

    ''' <summary>
    ''' To give the offset of the reinforcement, the default is zero that means the reinforcement is located at the middle of the cross section
    ''' </summary>
    Public Property [TransversePosition] As Double?
        Get
            Return GetMeasureValue(AttributeNames.TransversePosition)
        End Get
        Set(value As Double?)
            ' Passed on as given; the zero default described above is not applied in this class.
            SetMeasureValueIfChanged(AttributeNames.TransversePosition, value)
        End Set
    End Property

    ''' <remarks>Allowed values are defined in the type IfcReinforcingBarRoleEnum.</remarks>
    Public Property [ReinforcementRole] As String
        Get
            Return GetStringValue(AttributeNames.ReinforcementRole)
        End Get
        Set(value As String)
            ' Stored as given and not checked against IfcReinforcingBarRoleEnum here.
            SetStringValueIfChanged(AttributeNames.ReinforcementRole, value)
        End Set
    End Property

    ''' <summary>
    ''' Relationship to its section definition (cross-section)
    ''' </summary>
    Public Property [SectionDefinition] As IfcSectionProperties
        Get
            Dim result As IfcSectionProperties
            ' Nothing when no section is referenced or the row wraps as another type.
            Dim entity As Ifc4Base = Factory.GetWrapper(GetReferencedRow(AttributeNames.SectionDefinition))
            If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcSectionProperties) Then
                result = DirectCast(entity, IfcSectionProperties)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set(value As IfcSectionProperties)
            ' Value must not be Nothing, because its Row is read without a check.
            SetReferencedRow(AttributeNames.SectionDefinition, value.Row)
        End Set
    End Property

    Public Property [CrossSectionReinforcementDefinitions] As List(Of IfcReinforcementBarProperties)
        Get
            ' Always a new list, never Nothing. Edits to it reach the model only when the list is
            ' assigned back.
            Dim result As New List(Of IfcReinforcementBarProperties)
            Dim rows As List(Of Row) = GetReferencedRowList(AttributeNames.CrossSectionReinforcementDefinitions)
            Dim entity As Ifc4Base
            If (rows IsNot Nothing) AndAlso (rows.Count > 0) Then
                For Each row As Row In rows
                    entity = Factory.GetWrapper(row)
                    ' Rows that don't wrap as IfcReinforcementBarProperties are dropped. With four
                    ' stored rows, one of them another type, three items come back.
                    If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcReinforcementBarProperties) Then
                        result.Add(DirectCast(entity, IfcReinforcementBarProperties))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcReinforcementBarProperties))
            Dim rows As New List(Of Row)
            ' The value and each item must be non-Nothing; the order is kept as given.
            For Each w As IfcReinforcementBarProperties In value
                rows.Add(w.Row)
            Next
            SetReferencedRowList(AttributeNames.CrossSectionReinforcementDefinitions, rows)
        End Set
    End Property

    'endregion

End Class
End Namespace
