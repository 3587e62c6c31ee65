Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMaterialProperties.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMaterialProperties
    ''' SUBTYPE
    '''   OF ( IfcExtendedProperties );
    ''' Material	 :	 IfcMaterialDefinition;
    'UNIQUENESS 
    ''' </remarks>
    Public Partial Class IfcMaterialProperties
        Inherits IfcExtendedProperties


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMaterialProperties in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Exceptions from InitializeWrapper are swallowed. Failures in the base constructor or
            ' in BaseInitializeWrapper still propagate.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMaterialProperties wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the row-less IfcExtendedProperties constructor, before any
            ' table is known.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MaterialProperties)
            ' This must come before InitializeWrapper so initialization works on the
            ' MaterialProperties table.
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
        ''' Material
        ''' </summary>

        Public Property Material As IfcMaterialDefinition
            Get
                'read 1..n referenced rows and converts them to wrapper
                Dim referencedRow = GetReferencedRow(DcColumnName.Material)
                'cast to non ifc object if possible
                Dim wrapper = Factory.GetWrapper(referencedRow)
                'check for right type and pass on 
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcMaterialDefinition Then
                    ' Material is typed as IfcMaterialDefinition, so any wrapper deriving from it
                    ' passes the TypeOf check.
                    Return DirectCast(wrapper, IfcMaterialDefinition)
                End If
                ' Nothing is returned for an empty reference and also for a row whose wrapper is
                ' not an IfcMaterialDefinition.
                Return Nothing
            End Get
            Set(value As IfcMaterialDefinition)

                'add a the rows to the row list
                SetReferencedRow(DcColumnName.Material, value.Row)

            End Set
        End Property
#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
