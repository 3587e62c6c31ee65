Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMaterialProfileWithOffsets.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMaterialProfileWithOffsets
    ''' SUBTYPE
    '''   OF ( IfcMaterialProfile );
    ''' OffsetValues	 :	 LIST  [1:3]  OF IfcLengthMeasure;
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMaterialProfileWithOffsets
        Inherits IfcMaterialProfile


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMaterialProfileWithOffsets in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Exceptions from InitializeWrapper are swallowed, while exceptions from the base
            ' constructor and BaseInitializeWrapper are not.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMaterialProfileWithOffsets wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only picks the row-less IfcMaterialProfile constructor.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MaterialProfileWithOffsets)
            ' This is set before InitializeWrapper so initialization sees the
            ' MaterialProfileWithOffsets table.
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
        ''' OffsetValues
        ''' </summary>

        Public Property OffsetValues As List(Of Double)
            Get
                ' The schema allows 1 to 3 offsets, but nothing here checks the length of the list
                ' that is read.
                Return GetMeasureValueList(DcColumnName.OffsetValues)
            End Get
            Set(value As List(Of Double))

                ' No length check is made before the list goes to SetMeasureValueList, so a list
                ' of 0 or 4 offsets is not rejected at this point.
                SetMeasureValueList(DcColumnName.OffsetValues, value)
            End Set
        End Property



#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
