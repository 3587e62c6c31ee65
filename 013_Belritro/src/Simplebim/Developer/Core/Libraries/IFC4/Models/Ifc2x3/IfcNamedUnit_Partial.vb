' Wraps two kinds of named unit over DataCube rows. One is defined only by a name. The other has a
' name plus a conversion factor that references an IfcMeasureWithUnit row. Both follow the same
' construction pattern: they wrap an existing Row, or they run the Boolean base constructor and
' bind to their own table from a Model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcContextDependentUnit
        Inherits IfcNamedUnit

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Binds to the IfcContextDependentUnit table after the Boolean base constructor has run.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(SchemaNames.IfcContextDependentUnit)
            SetTable(table, False)
        End Sub

        Public Property Name As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.Name)
            End Get
            Set
                SetStringValueIfChanged(Ifc2x3AttributeNames.Name, value)
            End Set
        End Property

    End Class

    Public Class IfcConversionBasedUnit
        Inherits IfcNamedUnit

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(SchemaNames.IfcConversionBasedUnit)
            SetTable(table, False)
        End Sub

        Public Property Name As String
            Get
                Return GetStringValue(Ifc2x3AttributeNames.Name)
            End Get
            Set
                SetStringValueIfChanged(
                    Ifc2x3AttributeNames.Name, value)
            End Set
        End Property

        ''' <summary>
        ''' Reads resolve the stored row through Factory.GetWrapper and give Nothing when it is not
        ''' an IfcMeasureWithUnit; writes keep only value.Row, so value must not be Nothing.
        ''' </summary>
        Public Property ConversionFactor As IfcMeasureWithUnit
            Get
                Dim result As IfcMeasureWithUnit
                Dim wrapper As Ifc2x3Base = Factory.GetWrapper(
                    GetReferencedRow(Ifc2x3AttributeNames.ConversionFactor))
                If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcMeasureWithUnit Then
                    result = CType(wrapper, IfcMeasureWithUnit)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set
                SetReferencedRow(Ifc2x3AttributeNames.ConversionFactor, value.Row)
            End Set
        End Property

    End Class

End Namespace
