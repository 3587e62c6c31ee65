Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMeasureWithUnit.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMeasureWithUnit
    ''' ValueComponent	 :	 IfcValue;
    ''' UnitComponent	 :	 IfcUnit;
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMeasureWithUnit
        Inherits Ifc4Base


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMeasureWithUnit in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Exceptions from InitializeWrapper are swallowed, while those from the base
            ' constructor and BaseInitializeWrapper propagate.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMeasureWithUnit wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MeasureWithUnit)
            ' No base constructor is named here, so the implicit parameterless MyBase.New() runs
            ' before the MeasureWithUnit table is set.
            SetTable(thisTable, False)

            'calls specific initializes, if existing
            Try
                ' InitializeWrapper runs only after the table is set, so initialization sees
                ' MeasureWithUnit.
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try

        End Sub



#End Region

#Region "Attributes"



        ''' <summary>
        ''' UnitComponent
        ''' </summary>

        Public Property UnitComponent As Ifc4Base
            Get
                ' The wrapper comes back as Ifc4Base without a type check, because IfcUnit in the
                ' schema covers several entity types. Callers must test for the concrete unit type
                ' themselves.
                Return Factory.GetWrapper(GetReferencedRow(DcColumnName.UnitComponent))
            End Get
            Set(value As Ifc4Base)
                ' value.Row is read here, so assigning Nothing throws instead of clearing the
                ' unit.
                SetReferencedRow(DcColumnName.UnitComponent, value.Row)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
