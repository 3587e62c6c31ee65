Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMember. It supports the following transformations: (ProvidesBoundaries, ConnectsToElements, ConnectsPathElements, ConnectsPortElements, AssignToGroup, AssociatesMaterial, ProjectsElements, HasOpenings, FillsVoids, AdheresToElements, InteractsWithElements, BelongsToZone, )
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMember
    ''' SUBTYPE
    '''   OF ( IfcBuildingElement );
    ''' PredefinedType	 :	 OPTIONAL IfcMemberTypeEnum;
    ''' WHERE 
    '''   WR21	 :	 NOT(EXISTS(PredefinedType) AND (PredefinedType = IfcMemberTypeEnum.USERDEFINED));
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMember
        Inherits IfcBuildingElement


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMember in the specified row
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
        ''' Creates member in a new row</summary> 
        ''' <param name="dummy">Dummy parameter as a overload identifier for internal use only. Just ignore</param>
        Protected Sub New(ByVal dummy As Boolean)
            'call super class constructor 
            MyBase.New(dummy)
            ' IfcMemberStandardCase reaches this constructor through MyBase.New(True). It runs
            ' BaseInitialize but not InitializeWrapper, which the subclass's model constructor
            ' calls after it has set its own table.
            Try
                'calls initialize, if existing. (Why is that important? To be safe for accidently separation of constructor and initialisation in later changes)
                MyBase.BaseInitialize()

            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try

        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMember wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the row-less IfcBuildingElement constructor.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.Member)
            ' This is set before InitializeWrapper so initialization works on the Member table.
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
                ' PredefinedType is plain text here, and values are not checked against
                ' IfcMemberTypeEnum.
                Return GetStringValue(DcColumnName.PredefinedType)
            End Get
            Set(value As String)
                ' The WR21 rule in the remarks is not checked by this setter.
                SetStringValueIfChanged(DcColumnName.PredefinedType, value)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
