' Wraps an IfcPipeSegmentType entity over a row of its table and exposes its required
' PredefinedType as a string.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPipeSegmentType
    ''' 
    '''     IfcPipeSegmentType
    '''     SUBTYPE OF (IfcFlowSegmentType);
    '''     PredefinedType : IfcPipeSegmentTypeEnum;
    ''' 
    ''' </summary>
    Public Class IfcPipeSegmentType
        Inherits IfcFlowSegmentType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Used to create a new entity: the base's Boolean constructor runs with no row, then the
        ''' IfcPipeSegmentType table is looked up and assigned.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPipeSegmentType)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute PredefinedType : IfcPipeSegmentTypeEnum
        ''' </summary>
        Public Property PredefinedType() As String
            get
                ' Though required by the schema, the attribute is read like an optional string,
                ' and this getter does not check for presence.
                Return GetStringValue(ModelSchema.IfcPipeSegmentTypePredefinedType)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPipeSegmentTypePredefinedType, value)
            end set
        End Property


    End Class
End Namespace
