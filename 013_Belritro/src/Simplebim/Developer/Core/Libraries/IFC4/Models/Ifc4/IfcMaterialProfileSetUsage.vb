Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Represents the IFC data type IfcMaterialProfileSetUsage.
    ''' </summary> 
    ''' <remarks>Possible derived IFC Groundtypes: </remarks>    ''' <remarks> the formal IFC definition of this entity is as follows:
    '''ENTITY IfcMaterialProfileSetUsage
    ''' SUBTYPE
    '''   OF ( IfcMaterialUsageDefinition );
    ''' ForProfileSet	 :	 IfcMaterialProfileSet;
    ''' CardinalPoint	 :	 OPTIONAL IfcInteger;
    ''' ReferenceExtent	 :	 OPTIONAL IfcNonNegativeLengthMeasure;
    'END_ENTITY -- ifc4</remarks>
    Public Partial Class IfcMaterialProfileSetUsage
        Inherits IfcMaterialUsageDefinition


#Region "Constructors"
        ''' <summary>
        ''' Create a new IfcMaterialProfileSetUsage in the specified row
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
            ' This is the constructor that IfcMaterialProfileSetUsageTapering reaches through
            ' MyBase.New(True). The Boolean is ignored further down, where
            ' IfcMaterialUsageDefinition calls the parameterless base constructor. Any exception
            ' from BaseInitialize is swallowed, and construction carries on.
            Try
                'calls initialize, if existing. (Why is that important? To be safe for accidently separation of constructor and initialisation in later changes)
                MyBase.BaseInitialize()

            Catch ex As Exception
                'to suppress unhandled exceptions and error messages if subclass throws error. 
            End Try

        End Sub

        ''' <summary>
        ''' Create a new not connected IfcMaterialProfileSetUsage wrapper
        ''' </summary>
        Public Sub New(ByVal model As Model)
            ' The Boolean only selects the protected constructor above, so BaseInitialize runs
            ' before the table is set.
            MyBase.New(True)

            'add table for this type
            Dim thisTable = model.Tables(DcTableName.MaterialProfileSetUsage)
            ' This is set before InitializeWrapper so initialization sees the
            ' MaterialProfileSetUsage table. The tapering subtype sets its own table instead.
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
        ''' ForProfileSet
        ''' </summary>

        Public Property ForProfileSet As IfcMaterialProfileSet
            Get
                'read 1..n referenced rows and converts them to wrapper
                Dim referencedRow = GetReferencedRow(DcColumnName.ForProfileSet)
                'cast to non ifc object if possible
                Dim wrapper = Factory.GetWrapper(referencedRow)
                'check for right type and pass on 
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcMaterialProfileSet Then
                    ' Subclasses of IfcMaterialProfileSet also pass the TypeOf check.
                    Return DirectCast(wrapper, IfcMaterialProfileSet)
                End If
                ' Nothing covers both a missing reference and a row that does not wrap to an
                ' IfcMaterialProfileSet.
                Return Nothing
            End Get
            Set(value As IfcMaterialProfileSet)

                'add a the rows to the row list
                SetReferencedRow(DcColumnName.ForProfileSet, value.Row)

            End Set
        End Property
        ''' <summary>
        ''' CardinalPoint
        ''' </summary>

        Public Property CardinalPoint As System.Nullable(Of Int32)
            Get
                ' The schema types CardinalPoint as IfcInteger and keeps it as a nullable Int32.
                Return GetIntegerValue(DcColumnName.CardinalPoint)
            End Get
            Set(value As System.Nullable(Of Int32))
                SetIntegerValueIfChanged(DcColumnName.CardinalPoint, value)
            End Set
        End Property
        ''' <summary>
        ''' ReferenceExtent
        ''' </summary>

        Public Property ReferenceExtent As System.Nullable(Of Double)
            Get
                ' ReferenceExtent is a non-negative length in the schema. Values are not checked
                ' on read.
                Return GetMeasureValue(DcColumnName.ReferenceExtent)
            End Get
            Set(value As System.Nullable(Of Double))
                ' Nothing here rejects a negative extent before it is written. A value of 0 is
                ' allowed by the schema.
                SetMeasureValueIfChanged(DcColumnName.ReferenceExtent, value)
            End Set
        End Property

#End Region

#Region "Methods"
#End Region

    End Class

End Namespace
