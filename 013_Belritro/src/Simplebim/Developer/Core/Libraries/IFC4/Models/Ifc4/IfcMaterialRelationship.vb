Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMaterialRelationship.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMaterialRelationship
    ''' SUBTYPE
    '''   OF ( IfcResourceLevelRelationship );
    ''' RelatingMaterial	 :	 IfcMaterial;
    ''' RelatedMaterials	 :	 SET  [1:?]  OF IfcMaterial;
    ''' Expression	 :	 OPTIONAL IfcText;
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMaterialRelationship
        Inherits IfcResourceLevelRelationship


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMaterialRelationship in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Exceptions from InitializeWrapper are swallowed, but those from the base constructor
            ' and BaseInitializeWrapper are not.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMaterialRelationship wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the row-less IfcResourceLevelRelationship constructor.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MaterialRelationship)
            ' This is set before InitializeWrapper so initialization sees the MaterialRelationship
            ' table.
            SetTable(thisTable, False)

            'calls specific initializes, if existing
            Try
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try

        End Sub



#End Region

#Region "Attributes"



        ''' <summary>
        ''' RelatingMaterial
        ''' </summary>

        Public Property RelatingMaterial As IfcMaterial
            Get
                'read 1..n referenced rows and converts them to wrapper
                Dim referencedRow = GetReferencedRow(DcColumnName.RelatingMaterial)
                'cast to non ifc object if possible
                Dim wrapper = Factory.GetWrapper(referencedRow)
                'check for right type and pass on 
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcMaterial Then
                    ' Subclasses of IfcMaterial also pass the TypeOf check and are returned.
                    Return DirectCast(wrapper, IfcMaterial)
                End If
                ' Nothing means either that no row is referenced or that the row does not wrap to
                ' an IfcMaterial.
                Return Nothing
            End Get
            Set(value As IfcMaterial)

                'add a the rows to the row list
                SetReferencedRow(DcColumnName.RelatingMaterial, value.Row)

            End Set
        End Property
        ''' <summary>
        ''' RelatedMaterials
        ''' </summary>

        Public Property RelatedMaterials As List(Of IfcMaterial)
            Get
                ' A new list is built on every read. Adding to or removing from the returned list
                ' does not change the model, so assign the property to store changes.
                Dim list As New List(Of IfcMaterial)
                'read 1..n referenced rows and converts them to wrapper
                Dim referencedRowList = GetReferencedRowList(DcColumnName.RelatedMaterials)
                'cast to non ifc objects if possible
                If referencedRowList IsNot Nothing AndAlso referencedRowList.Count > 0 Then
                    ' A Nothing or empty row list skips the loop, and the getter returns an empty
                    ' list, never Nothing.
                    For Each referencedRow As Row In referencedRowList
                        Dim wrapper = Factory.GetWrapper(referencedRow)
                        ' Rows with no wrapper, or with a wrapper that is not an IfcMaterial, are
                        ' skipped silently. The result can therefore hold fewer items than there
                        ' are stored rows.
                        If Not wrapper Is Nothing Then
                            'check for right type and pass on 
                            If TypeOf wrapper Is IfcMaterial Then
                                list.Add(DirectCast(wrapper, IfcMaterial))
                            End If
                        End If
                    Next
                End If
                ' The order follows the stored row list. The schema's SET has no order of its own.
                Return list
            End Get
            Set(value As List(Of IfcMaterial))

                'add a the rows to the row list
                Dim rowList As New List(Of Row)
                ' Every element's Row is read before SetReferencedRowList runs. A Nothing list or
                ' element throws before this setter writes anything.
                For Each obj As IfcMaterial In value
                    rowList.Add(obj.Row)
                Next
                ' The schema asks for at least one material and no duplicates, but this setter
                ' passes on an empty list or repeated rows without checking.
                SetReferencedRowList(DcColumnName.RelatedMaterials, rowList)

            End Set
        End Property
        ''' <summary>
        ''' Expression
        ''' </summary>

        Public Property Expression As String
            Get
                Return GetStringValue(DcColumnName.Expression)
            End Get
            Set(value As String)
                ' Expression is optional in the schema, so Nothing is a valid value to hand on.
                SetStringValueIfChanged(DcColumnName.Expression, value)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
