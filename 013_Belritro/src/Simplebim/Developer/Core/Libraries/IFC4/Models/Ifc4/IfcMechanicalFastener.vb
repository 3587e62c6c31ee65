Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMechanicalFastener.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMechanicalFastener
    ''' SUBTYPE
    '''   OF ( IfcElementComponent );
    ''' NominalDiameter	 :	 OPTIONAL IfcPositiveLengthMeasure;
    ''' NominalLength	 :	 OPTIONAL IfcPositiveLengthMeasure;
    ''' PredefinedType	 :	 OPTIONAL IfcFastenerTypeEnum;
    ''' WHERE 
    '''   WR41	 :	 NOT(EXISTS(PredefinedType) AND (PredefinedType = IfcFastenerTypeEnum.USERDEFINED));
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMechanicalFastener
        Inherits IfcElementComponent


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMechanicalFastener in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Exceptions from InitializeWrapper are swallowed. Failures in the base constructor or
            ' BaseInitializeWrapper still propagate.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMechanicalFastener wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the row-less IfcElementComponent constructor.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MechanicalFastener)
            ' This is set before InitializeWrapper so initialization works on the
            ' MechanicalFastener table.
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
        ''' NominalDiameter
        ''' </summary>

        Public Property NominalDiameter As System.Nullable(Of Double)
            Get
                ' The schema requires a positive length. The value read here is not checked, so 0
                ' or a negative number comes back as stored.
                Return GetMeasureValue(DcColumnName.NominalDiameter)
            End Get
            Set(value As System.Nullable(Of Double))
                ' Nothing here rejects 0 or negative diameters before they are written.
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
                ' As with NominalDiameter, no check for a positive length is made here.
                SetMeasureValueIfChanged(DcColumnName.NominalLength, value)
            End Set
        End Property
        ''' <summary>
        ''' PredefinedType
        ''' </summary>

        Public Property PredefinedType As String
            Get
                ' PredefinedType is held as a plain string, so any text, not only
                ' IfcFastenerTypeEnum members, can appear here.
                Return GetStringValue(DcColumnName.PredefinedType)
            End Get
            Set(value As String)
                ' Neither the enumeration nor the WR41 rule in the remarks is checked by this
                ' setter.
                SetStringValueIfChanged(DcColumnName.PredefinedType, value)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
