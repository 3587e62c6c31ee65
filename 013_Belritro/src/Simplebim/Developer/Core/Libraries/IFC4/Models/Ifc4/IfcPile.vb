' Wraps one IfcPile entity, either an existing row or a new entity bound to the IfcPile table. Its
' two optional enumeration attributes are exposed as plain strings.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPile
    ''' 
    '''     IfcPile
    '''     SUBTYPE OF (IfcBuildingElement);
    '''     PredefinedType : OPTIONAL IfcPileTypeEnum;
    '''     ConstructionType : OPTIONAL IfcPileConstructionEnum;
    ''' 
    ''' </summary>
    Public Class IfcPile
        Inherits IfcBuildingElement

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Builds a new entity instead of wrapping a row. It goes through the base's Boolean
        ''' constructor with no row, then looks up this entity's own table by its ModelSchema key
        ''' and attaches the wrapper to it.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPile)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute PredefinedType : OPTIONAL IfcPileTypeEnum
        ''' </summary>
        Public Property PredefinedType() As String
            get
                ' Enumeration values are held as strings, so this getter and its setter make no
                ' check against the allowed pile types.
                Return GetStringValue(ModelSchema.IfcPilePredefinedType)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPilePredefinedType, value)
            end set
        End Property
        ''' <summary>
        ''' Attribute ConstructionType : OPTIONAL IfcPileConstructionEnum
        ''' </summary>
        Public Property ConstructionType() As String
            get
                ' Uses a separate column key from PredefinedType, so the two attributes are stored
                ' independently on the same row.
                Return GetStringValue(ModelSchema.IfcPileConstructionType)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPileConstructionType, value)
            end set
        End Property


    End Class
End Namespace
