' Wraps an IfcPipeFittingType entity and exposes its required PredefinedType as a string. The same
' wrapper shape serves both rows that already exist and new entities.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPipeFittingType
    ''' 
    '''     IfcPipeFittingType
    '''     SUBTYPE OF (IfcFlowFittingType);
    '''     PredefinedType : IfcPipeFittingTypeEnum;
    ''' 
    ''' </summary>
    Public Class IfcPipeFittingType
        Inherits IfcFlowFittingType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a fresh entity: the base is built without a row, then the wrapper is bound to
        ''' the IfcPipeFittingType table by its schema key.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPipeFittingType)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute PredefinedType : IfcPipeFittingTypeEnum
        ''' </summary>
        Public Property PredefinedType() As String
            get
                ' Required in the schema but read like an optional string. Nothing here enforces
                ' that a value is present or belongs to the enumeration.
                Return GetStringValue(ModelSchema.IfcPipeFittingTypePredefinedType)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPipeFittingTypePredefinedType, value)
            end set
        End Property


    End Class
End Namespace
