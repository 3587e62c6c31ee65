' Wraps a group record that adds no attributes of its own; all of its data comes through the
' inherited members.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcGroup
        Inherits IfcObject
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        ''' <summary>
        ''' Lets a derived class chain through to the base without this class binding its own table,
        ''' so the derived class can bind its own afterwards.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        Public Sub New(model As Model)
            ' Binds to the table under key 483476 only after chaining with True.
            MyBase.New(True)
            SetTable(model.Tables.Item(483476), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES


        'ENTITY INVERSE ATTRIBUTES
    End Class


End Namespace
