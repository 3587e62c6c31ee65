Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMedicalDeviceType.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMedicalDeviceType
    ''' SUBTYPE
    '''   OF ( IfcFlowTerminalType );
    ''' PredefinedType	 :	 IfcMedicalDeviceTypeEnum;
    ''' WHERE 
    '''   WR1	 :	 SELF\IfcFlowTerminalType.PredefinedType <> IfcMedicalDeviceTypeEnum.USERDEFINED;
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMedicalDeviceType
        Inherits IfcFlowTerminalType


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMedicalDeviceType in the specified row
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
        ''' Create a new not connected IfcMedicalDeviceType wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the row-less IfcFlowTerminalType constructor.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MedicalDeviceType)
            ' This is set before InitializeWrapper so initialization sees the MedicalDeviceType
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
        ''' PredefinedType
        ''' </summary>

        Public Property PredefinedType As String
            Get
                ' WR1 in the remarks refers to PredefinedType through IfcFlowTerminalType. This
                ' property reads and writes the same PredefinedType column.
                Return GetStringValue(DcColumnName.PredefinedType)
            End Get
            Set(value As String)
                ' Neither the enumeration nor WR1 is checked here, and a required value may still
                ' be written as Nothing.
                SetStringValueIfChanged(DcColumnName.PredefinedType, value)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
