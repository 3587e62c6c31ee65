Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Entity IfcPhysicalComplexQuantity
    ''' 
    '''     IfcPhysicalComplexQuantity
    '''     HasQuantities : LIST [1:?] OF IfcPhysicalQuantity FOR PartOfComplex;
    '''     Discrimination : IfcLabel;
    '''     Quality : IfcLabel;
    '''     Usage : IfcLabel;
    ''' 
    ''' </summary>
    Public Class IfcPhysicalComplexQuantity
        Inherits IfcPhysicalQuantity

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Creates a new record. The base chain is entered through the flag constructor, which
            ' takes no row, and the table is then chosen by this entity's schema key, so the
            ' record goes into the complex quantity table and not a supertype table.
            Dim table As Table = model.Tables(ModelSchema.IfcPhysicalComplexQuantity)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' INVERSE Attribute HasQuantities : List Of IfcPhysicalQuantity For PartOfComplex [1:?]
        ''' </summary>
        Public Property HasQuantities() As List(Of IfcPhysicalQuantity)
            get
                ' A new list is built on every read, so adding to or removing from the returned
                ' list does not change the model; assign the property to store changes.
                dim result As new List(Of IfcPhysicalQuantity)()
                ' Inverse attribute from another wrapper object, here the column name on this wrapper object is used for lookup as it is stored on the other object
                Dim rows As List(Of Row)  = GetReferencedRowList(ModelSchema.IfcPhysicalQuantityPartOfComplex)
                ' No referencing rows, or Nothing from the lookup, gives an empty list, never
                ' Nothing.
                If Not rows Is Nothing Andalso ( rows.Count > 0 ) Then
                    For Each row As Row In rows
                        Dim wrapper As Ifc4Base = Factory.GetWrapper(row)
                        ' Rows whose wrapper is missing or not a physical quantity are skipped, so
                        ' the count can be lower than the number of referencing rows.
                        if not wrapper is nothing Andalso (TypeOf wrapper Is IfcPhysicalQuantity) then
                            result.Add(TryCast(wrapper, IfcPhysicalQuantity))
                        End If
                    Next
                End If
                return result
            end get
            set(value As List(Of IfcPhysicalQuantity))
                dim quantities As List(Of Row) = new List(Of Row)()
                ' value and each entry must not be Nothing, since both are read directly. Rows are
                ' written in list order, and an empty list is passed on as is even though the
                ' schema asks for at least one entry.
                For Each quantity As IfcPhysicalQuantity In value
                    quantities.Add(quantity.Row)
                Next

                ' The same PartOfComplex key that the getter reads, so a list written here is what
                ' the next read finds.
                SetReferencedRowList(ModelSchema.IfcPhysicalQuantityPartOfComplex, quantities)
            end set
        End Property
        ''' <summary>
        ''' Attribute Discrimination : IfcLabel
        ''' </summary>
        Public Property Discrimination() As String
            get
                Return GetStringValue(ModelSchema.IfcPhysicalComplexQuantityDiscrimination)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPhysicalComplexQuantityDiscrimination, value)
            end set
        End Property
        ''' <summary>
        ''' Attribute Quality : IfcLabel
        ''' </summary>
        Public Property Quality() As String
            get
                Return GetStringValue(ModelSchema.IfcPhysicalComplexQuantityQuality)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPhysicalComplexQuantityQuality, value)
            end set
        End Property
        ''' <summary>
        ''' Attribute Usage : IfcLabel
        ''' </summary>
        Public Property Usage() As String
            get
                Return GetStringValue(ModelSchema.IfcPhysicalComplexQuantityUsage)
            end get
            set(value As String)
                SetStringValueIfChanged(ModelSchema.IfcPhysicalComplexQuantityUsage, value)
            end set
        End Property


    End Class
End Namespace
