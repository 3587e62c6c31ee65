' Wraps an IfcPipeSegment entity, with an optional PredefinedType string stored on the row under
' its own ModelSchema column key.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPipeSegment
    ''' 
    '''     IfcPipeSegment
    '''     SUBTYPE OF (IfcFlowSegment);
    '''     PredefinedType : OPTIONAL IfcPipeSegmentTypeEnum;
    ''' 
    ''' </summary>
    Public Class IfcPipeSegment
        Inherits IfcFlowSegment

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The Model constructor bypasses the row-taking base constructor and instead binds the
        ''' wrapper to the table registered under ModelSchema.IfcPipeSegment.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPipeSegment)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute PredefinedType : OPTIONAL IfcPipeSegmentTypeEnum
        ''' </summary>
        Public Property PredefinedType() As String
            get
                Return GetStringValue(ModelSchema.IfcPipeSegmentPredefinedType)
            end get
            set(value As String)
                ' The value is passed straight to SetStringValueIfChanged under the getter's key.
                ' It is not validated against the pipe segment enumeration in this class.
                SetStringValueIfChanged(ModelSchema.IfcPipeSegmentPredefinedType, value)
            end set
        End Property


    End Class
End Namespace
