Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMaterialProfileSetUsageTapering.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMaterialProfileSetUsageTapering
    ''' SUBTYPE
    '''   OF ( IfcMaterialProfileSetUsage );
    ''' ForProfileEndSet	 :	 IfcMaterialProfileSet;
    ''' CardinalEndPoint	 :	 OPTIONAL IfcCardinalPointReference;
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMaterialProfileSetUsageTapering
        Inherits IfcMaterialProfileSetUsage


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMaterialProfileSetUsageTapering in the specified row
        ''' </summary>
        Public Sub New(ByVal row As Row)
            'call super class constructor 
            MyBase.New(row)
            'calls initializes, if existing. 
            MyBase.BaseInitializeWrapper()
            ' Only exceptions from InitializeWrapper are swallowed here. A failure in the base
            ' constructor or in BaseInitializeWrapper still reaches the caller. If
            ' InitializeWrapper throws, the caller gets a wrapper in whatever state it had
            ' reached.
            Try
                'calls initialize, if existing. 
                InitializeWrapper()
            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try


        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMaterialProfileSetUsageTapering wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the protected, row-less constructor of
            ' IfcMaterialProfileSetUsage. That constructor runs BaseInitialize before this type's
            ' table is set.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MaterialProfileSetUsageTapering)
            ' The table is set before InitializeWrapper runs, so initialization works against the
            ' MaterialProfileSetUsageTapering table.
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
        ''' ForProfileEndSet
        ''' </summary>

        Public Property ForProfileEndSet As IfcMaterialProfileSet
            Get
                'read 1..n referenced rows and converts them to wrapper
                Dim referencedRow = GetReferencedRow(DcColumnName.ForProfileEndSet)
                'cast to non ifc object if possible
                Dim wrapper = Factory.GetWrapper(referencedRow)
                'check for right type and pass on 
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcMaterialProfileSet Then
                    ' Any wrapper that passes the TypeOf check is returned, including a subclass
                    ' of IfcMaterialProfileSet.
                    Return DirectCast(wrapper, IfcMaterialProfileSet)
                End If
                ' Nothing covers both an empty reference and a row that wraps to another type, and
                ' callers cannot tell the two apart.
                Return Nothing
            End Get
            Set(value As IfcMaterialProfileSet)

                'add a the rows to the row list
                SetReferencedRow(DcColumnName.ForProfileEndSet, value.Row)

            End Set
        End Property
        ''' <summary>
        ''' CardinalEndPoint
        ''' </summary>

        Public Property CardinalEndPoint As System.Nullable(Of Int32)
            Get
                ' The schema type IfcCardinalPointReference is read and written through the same
                ' nullable Int32 accessors as CardinalPoint.
                Return GetIntegerValue(DcColumnName.CardinalEndPoint)
            End Get
            Set(value As System.Nullable(Of Int32))
                SetIntegerValueIfChanged(DcColumnName.CardinalEndPoint, value)
            End Set
        End Property



#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
