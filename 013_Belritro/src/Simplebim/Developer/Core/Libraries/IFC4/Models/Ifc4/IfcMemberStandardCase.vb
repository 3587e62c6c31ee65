Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMemberStandardCase. It supports the following transformations: (ProvidesBoundaries, ConnectsToElements, ConnectsPathElements, ConnectsPortElements, AssignToGroup, AssociatesMaterial, ProjectsElements, HasOpenings, FillsVoids, AdheresToElements, InteractsWithElements, BelongsToZone, )
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMemberStandardCase
    ''' SUBTYPE
    '''   OF ( IfcMember );
    'UNIQUENESS 
    ''' </remarks>
    Public Partial Class IfcMemberStandardCase
        Inherits IfcMember


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMemberStandardCase in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Exceptions from InitializeWrapper are swallowed, while those from IfcMember's row
            ' constructor and BaseInitializeWrapper propagate.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub


        ''' <summary>
        ''' Create a new not connected IfcMemberStandardCase wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' This goes through IfcMember's protected constructor, which runs BaseInitialize with
            ' exceptions suppressed and sets no table.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MemberStandardCase)
            ' The MemberStandardCase table, not the Member table, is set here, so the new wrapper
            ' belongs to this subtype's table.
            SetTable(thisTable, False)

            'calls specific initializes, if existing
            Try
                ' This runs last, after both the base initialization and the table assignment are
                ' done.
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try

        End Sub



#End Region

#Region "Attributes"


#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
