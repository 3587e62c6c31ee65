' Wraps an IfcPipeFitting entity from the model's tables and exposes its optional PredefinedType
' as a string held on the wrapped row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPipeFitting
    ''' 
    '''     IfcPipeFitting
    '''     SUBTYPE OF (IfcFlowFitting);
    '''     PredefinedType : OPTIONAL IfcPipeFittingTypeEnum;
    ''' 
    ''' </summary>
    Public Class IfcPipeFitting
        Inherits IfcFlowFitting

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Runs the base's flag constructor rather than the row one, then attaches this object to
        ''' the IfcPipeFitting table fetched from model.Tables.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(ModelSchema.IfcPipeFitting)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Attribute PredefinedType : OPTIONAL IfcPipeFittingTypeEnum
        ''' </summary>
        Public Property PredefinedType() As String
            get
                Return GetStringValue(ModelSchema.IfcPipeFittingPredefinedType)
            end get
            set(value As String)
                ' The setter uses the same ModelSchema column key as the getter above. Any string
                ' is passed on, since no enumeration check is made in this class.
                SetStringValueIfChanged(ModelSchema.IfcPipeFittingPredefinedType, value)
            end set
        End Property


    End Class
End Namespace
