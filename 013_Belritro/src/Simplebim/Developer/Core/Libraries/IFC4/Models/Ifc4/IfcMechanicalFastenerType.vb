Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMechanicalFastenerType.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMechanicalFastenerType
    ''' SUBTYPE
    '''   OF ( IfcElementComponentType );
    ''' PredefinedType	 :	 IfcFastenerTypeEnum;
    ''' NominalDiameter	 :	 OPTIONAL IfcPositiveLengthMeasure;
    ''' NominalLength	 :	 OPTIONAL IfcPositiveLengthMeasure;
    ''' WHERE 
    '''   WR1	 :	 (PredefinedType <> IfcFastenerTypeEnum.USERDEFINED);
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMechanicalFastenerType
        Inherits IfcElementComponentType


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMechanicalFastenerType in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Exceptions from InitializeWrapper are swallowed, while failures in the base
            ' constructor and BaseInitializeWrapper propagate.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMechanicalFastenerType wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the row-less IfcElementComponentType constructor.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MechanicalFastenerType)
            ' This is set before InitializeWrapper so initialization sees the
            ' MechanicalFastenerType table.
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
        ''' PredefinedType
        ''' </summary>

        Public Property PredefinedType As String
            Get
                ' PredefinedType is required in the schema, but the string read here is not
                ' checked against IfcFastenerTypeEnum.
                Return GetStringValue(DcColumnName.PredefinedType)
            End Get
            Set(value As String)
                ' The WR1 rule in the remarks is not checked here, and neither is a missing value.
                SetStringValueIfChanged(DcColumnName.PredefinedType, value)
            End Set
        End Property
        ''' <summary>
        ''' NominalDiameter
        ''' </summary>

        Public Property NominalDiameter As System.Nullable(Of Double)
            Get
                ' The schema asks for a positive length, but nothing here rejects 0 or negative
                ' values.
                Return GetMeasureValue(DcColumnName.NominalDiameter)
            End Get
            Set(value As System.Nullable(Of Double))
                SetMeasureValueIfChanged(DcColumnName.NominalDiameter, value)
            End Set
        End Property
        ''' <summary>
        ''' NominalLength
        ''' </summary>

        Public Property NominalLength As System.Nullable(Of Double)
            Get
                Return GetMeasureValue(DcColumnName.NominalLength)
            End Get
            Set(value As System.Nullable(Of Double))
                ' No check for a positive length is made before writing.
                SetMeasureValueIfChanged(DcColumnName.NominalLength, value)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
