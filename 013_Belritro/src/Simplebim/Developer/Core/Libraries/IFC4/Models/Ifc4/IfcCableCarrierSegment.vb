' Represents a cable carrier segment row. Both constructors feed the shared base chain, and the
' model constructor also binds the object to its table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCableCarrierSegment
        Inherits IfcFlowSegment

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCCABLECARRIERSEGMENT)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Reads and writes the string under ATTR.D13_CableCarrierSegmentType through the base
        ''' getter and setter helpers.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(ATTR.D13_CableCarrierSegmentType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(ATTR.D13_CableCarrierSegmentType, value)
            End Set
        End Property

    End Class
End Namespace
