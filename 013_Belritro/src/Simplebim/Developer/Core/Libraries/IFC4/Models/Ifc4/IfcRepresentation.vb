' Abstract base for representation wrappers, holding a reference to a representation context, two
' string fields and an ordered list of representation items. Both constructors are protected and
' neither calls SetTable, so concrete subclasses supply the table. The Items getter rebuilds a
' filtered, typed list from the stored rows on each read, and the setter writes the full row list
' back. Edits therefore reach the model only by reassigning Items.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcRepresentation
        Inherits Ifc4Base

#Region "Constructors"

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Subclass model constructors reach this overload through MyBase.New(True); it runs only
        ''' Ifc4Base's parameterless constructor, leaving table binding to the subclass.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub

#End Region

#Region "Properties"

        Public Property ContextOfItems As IfcRepresentationContext
            Get
                ' TryCast turns a referenced row of any non-context type into Nothing.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRepresentation_ContextOfItems)), IfcRepresentationContext)
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRepresentation_ContextOfItems, Value.Row)
            End Set
        End Property

        Public Property RepresentationIdentifier As String
            Get
                Return GetStringValue(FIELDID_IfcRepresentation_RepresentationIdentifier)
            End Get
            Set
                SetStringValueIfChanged(FIELDID_IfcRepresentation_RepresentationIdentifier, Value)
            End Set
        End Property

        Public Property RepresentationType As String
            Get
                Return GetStringValue(FIELDID_IfcRepresentation_RepresentationType)
            End Get
            Set
                SetStringValueIfChanged(FIELDID_IfcRepresentation_RepresentationType, Value)
            End Set
        End Property

        Public Property Items As List(Of IfcRepresentationItem)
            Get
                ' Starts empty, so a missing or empty stored list reads as an empty list, never
                ' Nothing.
                Dim list As New List(Of IfcRepresentationItem)
                Dim rows = GetReferencedRowList(FIELDID_IfcRepresentation_Items)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each r In rows
                        Dim w = Factory.GetWrapper(r)
                        ' Rows that wrap to Nothing or to a non-item type are skipped, and kept
                        ' items stay in stored order; for example, rows A, B, C with B unwrappable
                        ' give A, C.
                        If w IsNot Nothing AndAlso TypeOf w Is IfcRepresentationItem Then
                            list.Add(CType(w, IfcRepresentationItem))
                        End If
                    Next
                End If
                Return list
            End Get
            Set
                ' Each wrapper's Row is collected in order; an empty Value stores an empty row
                ' list, while a Nothing Value or element throws.
                Dim list As New List(Of Row)
                For Each v In Value
                    list.Add(v.Row)
                Next
                SetReferencedRowList(FIELDID_IfcRepresentation_Items, list)
            End Set
        End Property

#End Region

    End Class

End Namespace
