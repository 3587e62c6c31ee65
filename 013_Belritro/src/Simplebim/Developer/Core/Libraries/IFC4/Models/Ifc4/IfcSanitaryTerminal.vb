Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> Instantiate IfcSanitaryTerminal wrapper using data from a Row, usually supplied by a instance IfcSanitaryTerminal component </summary>
Public Class IfcSanitaryTerminal
    Inherits IfcFlowTerminal

    ''' <summary> Instantiate IfcSanitaryTerminal wrapper using data from a Row, usually supplied by a instance IfcSanitaryTerminal component </summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary> Instantiate IfcSanitaryTerminal wrapper using default values, used to create new instance of component IfcSanitaryTerminal </summary>
    Public Sub New(model As Model)
        ' True only selects the base constructor that takes no row. SetTable then binds the
        ' wrapper to this model's IfcSanitaryTerminal table.
        MyBase.New(True)

        Dim table As Table = model.Tables(TableNames.IfcSanitaryTerminal)
        SetTable(table, False)
    End Sub

    'region Properties

    ''' <remarks>Allowed values are defined in enum IfcSanitaryTerminalTypeEnum</remarks>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(AttributeNames.PredefinedType)
        End Get
        Set(value As String)
            ' The text is written as given; values outside IfcSanitaryTerminalTypeEnum are not
            ' rejected here.
            SetStringValueIfChanged(AttributeNames.PredefinedType, value)
        End Set
    End Property

    'endRegion

End Class
End Namespace
