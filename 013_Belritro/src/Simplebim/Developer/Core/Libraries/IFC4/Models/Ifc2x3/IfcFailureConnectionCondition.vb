' Wraps one row of the model's failure connection condition table and exposes six nullable
' doubles: the tension and compression failure values along X, Y and Z. Each property reads and
' writes its own column through the base's typed accessors, keyed by a member of Fields, so the
' class adds no fields of its own.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcFailureConnectionCondition
        Inherits IfcStructuralConnectionCondition

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Creates a wrapper for a new record. The base is built through its Boolean constructor,
        ''' then SetTable receives this model's own IfcFailureConnectionCondition table, so the key
        ''' passed to model.Tables decides which entity table the wrapper belongs to.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim t = model.Tables(Tables.IfcFailureConnectionCondition)
            Call SetTable(t, False)
        End Sub

        ''' <summary>
        ''' Double? lets an absent value travel as Nothing in both directions. The other five
        ''' properties follow the same pattern, each with its own Fields key.
        ''' </summary>
        Property TensionFailureX() As Double?
            Get
                Return GetDoubleValue(Fields.TensionFailureX)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(Fields.TensionFailureX, Value)
            End Set
        End Property

        Property TensionFailureY() As Double?
            Get
                Return GetDoubleValue(Fields.TensionFailureY)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(Fields.TensionFailureY, Value)
            End Set
        End Property

        Property TensionFailureZ() As Double?
            Get
                Return GetDoubleValue(Fields.TensionFailureZ)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(Fields.TensionFailureZ, Value)
            End Set
        End Property

        Property CompressionFailureX() As Double?
            Get
                Return GetDoubleValue(Fields.CompressionFailureX)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(Fields.CompressionFailureX, Value)
            End Set
        End Property

        Property CompressionFailureY() As Double?
            Get
                Return GetDoubleValue(Fields.CompressionFailureY)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(Fields.CompressionFailureY, Value)
            End Set
        End Property

        Property CompressionFailureZ() As Double?
            Get
                Return GetDoubleValue(Fields.CompressionFailureZ)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(Fields.CompressionFailureZ, Value)
            End Set
        End Property
    End Class

End Namespace
