' Wraps a row of the IFC2x3 actor table and exposes its actor reference as another wrapper. The
' getter turns the referenced row into a wrapper through the factory, and the setter stores only
' the row behind the given wrapper.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcActor
    Inherits IfcObject

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Lets subclasses pass the dummy flag up the chain, so they can bind their own table instead
    ''' of the actor table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableActor)
        SetTable(table, False)
    End Sub

    Public Property TheActor As Ifc2x3Base
        Get
            ' Typed only as Ifc2x3Base, because the factory chooses the wrapper class from the
            ' referenced row.
            Return Factory.GetWrapper(GetReferencedRow(Ifc2x3PrivateConstants.CColumnTheActor))
        End Get
        Set(value As Ifc2x3Base)
            ' The row is stored, not the wrapper, so a Nothing value raises NullReferenceException
            ' at value.Row.
            SetReferencedRow(Ifc2x3PrivateConstants.CColumnTheActor, value.Row)
        End Set
    End Property

End Class
End Namespace
