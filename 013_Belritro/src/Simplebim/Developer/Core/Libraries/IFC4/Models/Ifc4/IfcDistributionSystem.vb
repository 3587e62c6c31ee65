' Wraps a row as a distribution system whose long name and predefined type are read and written as
' strings through the inherited row accessors.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcDistributionSystem
        Inherits IfcSystem

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' This constructor is needed to hide the pseudo default constructor
        ''' </summary>
        ''' <param name="dummy"></param>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' This creates a new object in given table.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Model)
            ' Passes True to reach the Boolean base constructor, then binds the new object to the
            ' model table at ENTITY_TABLE_INDEX.
            MyBase.New(True)
            Dim table = model.Tables(ENTITY_TABLE_INDEX)
            SetTable(table, False)
        End Sub

        Public Property LongName As String
            Get
                Return GetStringValue(LongNameProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(LongNameProperty, value)
            End Set
        End Property

        Public Property PredefinedType As String
            Get
                ' PredefinedType is a free string, and nothing here limits it to a fixed set of
                ' values.
                Return GetStringValue(PredefinedTypeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(PredefinedTypeProperty, value)
            End Set
        End Property

    End Class
End Namespace
