Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> Instantiate IfcSanitaryTerminalType wrapper using data from a Row, usually supplied by a instance IfcSanitaryTerminalType component </summary>
''' <remarks>An IfcSanitaryTerminalType is understood as a set of attributes that remain constant for an IfcSanitaryTerminal.</remarks>
Public Class IfcSanitaryTerminalType
    Inherits IfcFlowTerminalType

    ''' <summary> Instantiate IfcSanitaryTerminalType wrapper using data from a Row, usually supplied by a instance IfcSanitaryTerminalType component </summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary> Instantiate IfcSanitaryTerminalType wrapper using default values, used to create new instance of component IfcSanitaryTerminalType </summary>
    Public Sub New(model As Model)
        ' The True flag only chooses the base constructor that takes no row. The wrapper then
        ' takes its table from the model passed in, so it is tied to that model.
        MyBase.New(True)

        Dim table As Table = model.Tables(TableNames.IfcSanitaryTerminalType)
        SetTable(table, False)
    End Sub

    'region Properties

    ''' <summary>Indication of the general type of sanitary terminal.</summary>
    ''' <remarks>IfcSanitaryTerminalTypeEnum</remarks>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(AttributeNames.PredefinedType)
        End Get
        Set(value As String)
            ' Written as given; whether it names an IfcSanitaryTerminalTypeEnum value is not
            ' checked here.
            SetStringValueIfChanged(AttributeNames.PredefinedType, value)
        End Set
    End Property

    'endRegion

End Class
End Namespace
