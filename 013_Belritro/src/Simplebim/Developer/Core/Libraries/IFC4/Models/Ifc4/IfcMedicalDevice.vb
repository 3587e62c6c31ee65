Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMedicalDevice.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMedicalDevice
    ''' SUBTYPE
    '''   OF ( IfcFlowTerminal );
    ''' PredefinedType	 :	 OPTIONAL IfcMedicalDeviceTypeEnum;
    ''' WHERE 
    '''   NoPredefinedTypeAndUserDefinedTypeNotSpecified	 :	 NOT(EXISTS(PredefinedType) AND (PredefinedType = IfcMedicalDeviceTypeEnum.USERDEFINED);
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMedicalDevice
        Inherits IfcFlowTerminal


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMedicalDevice in the specified row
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
        ''' Create a new not connected IfcMedicalDevice wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the row-less IfcFlowTerminal constructor.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MedicalDevice)
            ' This is set before InitializeWrapper so initialization works on the MedicalDevice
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
                ' PredefinedType is held as free text, so values outside IfcMedicalDeviceTypeEnum
                ' are not filtered out when read.
                Return GetStringValue(DcColumnName.PredefinedType)
            End Get
            Set(value As String)
                ' The schema's WHERE rule in the remarks is not checked by this setter.
                SetStringValueIfChanged(DcColumnName.PredefinedType, value)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
