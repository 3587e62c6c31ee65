' Abstract base that adds Name, Description and a list of IfcProperty references. Properties
' converts between row lists and wrappers: a read builds wrappers with Factory.GetWrapper, and a
' write collects the Row of each item. Only Protected constructors exist, so instances come
' through subclasses.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcExtendedProperties
    Inherits IfcPropertyAbstraction
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property Name As String
        Get
            Return Me.GetStringValue("Name")
        End Get
        Set
            Me.SetStringValueIfChanged("Name", Value)
        End Set
    End Property
    ''' <summary>
    ''' String
    ''' </summary>
    Public Property Description As String
        Get
            Return Me.GetStringValue("Description")
        End Get
        Set
            Me.SetStringValueIfChanged("Description", Value)
        End Set
    End Property
    ''' <summary>
    ''' List of objects.
    ''' </summary>
    Public Property Properties As List(Of IfcProperty)
        Get
            ' Every read builds a new list, so adding to it or removing from it stores nothing; to
            ' change the references, assign a list through the setter. A missing or empty
            ' reference list gives an empty list, and rows whose wrapper is not an IfcProperty are
            ' skipped.
            Dim list = new List(Of IfcProperty)()
            dim rows = GetReferencedRowList("Properties")
            If rows IsNot Nothing AndAlso rows.Count>0 Then
                For Each row As Row In rows
                    Dim wrapper As Ifc4Base = Factory.GetWrapper(row)
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcProperty Then
                        list.Add(TryCast(wrapper, IfcProperty))
                    End If
                Next
            End If
            Return list
        End Get
        Set
            Dim list = new List(Of Row)()
            ' Rows are stored in the order of the list; a Nothing list, or a Nothing item whose
            ' Row is read, throws.
            For Each item As IfcProperty In Value
                list.Add(item.Row)
            Next
            Me.SetReferencedRowList("Properties",list)
        End Set
    End Property
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class
End Namespace
