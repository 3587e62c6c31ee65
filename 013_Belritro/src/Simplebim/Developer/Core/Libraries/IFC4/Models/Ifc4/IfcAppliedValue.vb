Option Strict Off
Option Explicit On


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Entity <c>IfcAppliedValue</c>
''' </summary>
''' 
''' <remarks>
''' IfcAppliedValue (<see cref="Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Ifc4Base"/>)
''' Applied values define values that are applied to entities, e.g. prices, cost, budgets and other financial and non-financial measures. They have units, are defined as of a date, may be fixed for a certain time period, belong to applicability categories, can have arithmetic operators and conditions under which they are true, and are possibly hierarchically composed. For quantity takeoff, the IfcPhysicalQuantity and its subtypes can be used. 
''' </remarks>
Public Class IfcAppliedValue
    Inherits Ifc4Base

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAppliedValue"/>  from <see cref="DataCube.DataModel.Row"/>
    ''' </summary>
    ''' <param name="row">The row to construct the object from</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAppliedValue"/> 
    ''' </summary>
    ''' <param name="dummy">Not used</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Protected Sub New(ByVal dummy As Boolean)
        ' The flag is ignored and only tells this overload apart from the row one. No table is
        ' bound here, so a derived constructor using it must bind its own.
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcAppliedValue"/> 
    ''' </summary>
    ''' <param name="model">The model to construct the object in</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(model As DataCube.DataModel.Model)
        ' No base overload is named, so the parameterless base constructor runs before the table
        ' is bound.
        Dim table As DataCube.DataModel.Table = model.Tables("Ifc4IfcAppliedValue")
        SetTable(table, False)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Gets or sets the name.
    ''' </summary>
    ''' <value> The name. </value>
    Public Property Name() As String
        Get
            Return Me.GetStringValue("Name")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Name", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description.
    ''' </summary>
    ''' <value> The description. </value>
    Public Property Description() As String
        Get
            Return Me.GetStringValue("Description")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Description", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the unit basis.
    ''' </summary>
    ''' <value> The unit basis. </value>
    Public Property UnitBasis As IfcMeasureWithUnit
        Get
            ' Only an IfcMeasureWithUnit is returned. A missing reference or a row of another type
            ' reads as Nothing.
            Dim ifcCore = Me.Factory.GetWrapper(GetReferencedRow("UnitBasis"))
            If ifcCore IsNot Nothing AndAlso TypeOf ifcCore Is IfcMeasureWithUnit Then
                Return CType(ifcCore, IfcMeasureWithUnit)
            End If
            Return Nothing
        End Get
        Set(value As IfcMeasureWithUnit)
            ' value must not be Nothing, because its Row is read before the reference is stored.
            SetReferencedRow("UnitBasis", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the applicable date.
    ''' </summary>
    ''' <value> The applicable date. </value>
    Public Property ApplicableDate() As String
        Get
            ' Dates are held as text. This class does not parse or validate them.
            Return Me.GetStringValue("ApplicableDate")
        End Get
        Set(value As String)
            SetStringValueIfChanged("ApplicableDate", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the fixed until date.
    ''' </summary>
    ''' <value> The fixed until date. </value>
    Public Property FixedUntilDate() As String
        Get
            ' Being text, this value is not checked to fall after ApplicableDate.
            Return Me.GetStringValue("FixedUntilDate")
        End Get
        Set(value As String)
            SetStringValueIfChanged("FixedUntilDate", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the category.
    ''' </summary>
    ''' <value> The category. </value>
    Public Property Category() As String
        Get
            Return Me.GetStringValue("Category")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Category", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the condition.
    ''' </summary>
    ''' <value> The condition. </value>
    Public Property Condition() As String
        Get
            Return Me.GetStringValue("Condition")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Condition", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the arithmetic operator.
    ''' </summary>
    ''' <value> The arithmetic operator. </value>
    Public Property ArithmeticOperator() As String
        Get
            ' The operator is only stored here. Nothing in this class applies it to Components.
            Return Me.GetStringValue("ArithmeticOperator")
        End Get
        Set(value As String)
            SetStringValueIfChanged("ArithmeticOperator", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the components.
    ''' </summary>
    ''' <value> The components. </value>
    Public Property Components As List(Of IfcAppliedValue)
        Get
            ' A new list is built on every read, so changes to it do not reach the model until it
            ' is assigned back.
            Dim result As List(Of IfcAppliedValue) = New List(Of IfcAppliedValue)
            Dim ifcCoreRows = Me.GetReferencedRowList("Components")
            If ifcCoreRows IsNot Nothing AndAlso ifcCoreRows.Count > 0 Then
                Dim ifcCore As Ifc4Base
                For Each row As DataCube.DataModel.Row In ifcCoreRows
                    ifcCore = Me.Factory.GetWrapper(row)
                    ' The TypeOf test also accepts subtypes of IfcAppliedValue. Rows of any other
                    ' type are dropped, so Count can be lower than the stored row count.
                    If ifcCore IsNot Nothing AndAlso TypeOf ifcCore Is IfcAppliedValue Then
                        result.Add(CType(ifcCore, IfcAppliedValue))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcAppliedValue))
            ' Rows are collected before the single store call. A Nothing list or item therefore
            ' throws before the stored list changes. An empty list stores an empty list.
            Dim rows = New List(Of DataCube.DataModel.Row)
            For Each item In value
                rows.Add(item.Row)
            Next
            SetReferencedRowList("Components", rows)
        End Set
    End Property

#End Region

End Class
End Namespace
