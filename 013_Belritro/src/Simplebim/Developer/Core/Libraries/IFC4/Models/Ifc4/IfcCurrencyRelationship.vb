Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurrencyRelationship.
''' <remarks>          
''' This entity is a specific form of an IfcResourceLevelRelationship. It is used to relate one monetary unit to another monetary unit, the exchange ratio to use for the conversion,
''' plus the date and source of the monetary exchange.
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurrencyRelationship
''' SUBTYPE OF (IfcResourceLevelRelationship);
'''  RelatingMonetaryUnit : IfcMonetaryUnit;
'''  RelatedMonetaryUnit : IfcMonetaryUnit;
'''  ExchangeRate : OPTIONAL REAL;
'''  RateDateTime : OPTIONAL IfcDateAndTime;
'''  RateSource : OPTIONAL IfcLibraryInformation;
''' WHERE
'''  WR01 : SIZEOF(QUERY(cu &lt;* (SELF.RelatingMonetaryUnit, SELF.RelatedMonetaryUnit) | cu.Currency=&apos;EURO&apos;)) &lt;= 1;
'''  WR02 : SELF.RelatingMonetaryUnit :&lt;&gt;: SELF.RelatedMonetaryUnit;
'''END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurrencyRelationship
    Inherits IfcResourceLevelRelationship

#Region "Constructors"


    ''' <summary>
    ''' Use this constructor to wrap an existing Ifc4 object.
    ''' </summary>
    Public Sub New(ByVal row As Row)

        ' Wraps an existing row. No table lookup by name happens on this path.
        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Use this constructor to create a new empty Ifc4.
    ''' </summary>
    ''' <param name="model">The model to create the wrapped Ifc4 Object in.</param>
    Public Sub New(ByVal model As Model)

        ' MyBase.New must come first, so the table is bound after the empty base exists.
        MyBase.New(True)

        ' This key must match the identity key of the model's table.
        Dim tName As String = "IFC4:IfcCurrencyRelationship"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property RelatingMonetaryUnit As IfcMonetaryUnit
        Get
            ' A referenced row that does not wrap to an IfcMonetaryUnit reads as Nothing.
            Return TryCast(Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("IFC4:IfcCurrencyRelationship.RelatingMonetaryUnit")), IfcMonetaryUnit)
        End Get
        Set(ByVal value As IfcMonetaryUnit)
            ' value must not be Nothing. Nothing here stops the relating and related units from
            ' being the same row, which the type's where rule forbids.
            MyBase.SetReferencedRow("IFC4:IfcCurrencyRelationship.RelatingMonetaryUnit", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property RelatedMonetaryUnit As IfcMonetaryUnit
        Get
            ' A referenced row that does not wrap to an IfcMonetaryUnit reads as Nothing.
            Return TryCast(Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("IFC4:IfcCurrencyRelationship.RelatedMonetaryUnit")), IfcMonetaryUnit)
        End Get
        Set(ByVal value As IfcMonetaryUnit)
            ' value must not be Nothing, for the same reason as RelatingMonetaryUnit.
            MyBase.SetReferencedRow("IFC4:IfcCurrencyRelationship.RelatedMonetaryUnit", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property ExchangeRate As System.Nullable(Of Double)
        Get
            ' The Nullable type lets an unset rate be held apart from 0.0. The value is read
            ' through the plain double accessor.
            Return MyBase.GetDoubleValue("IFC4:IfcCurrencyRelationship.ExchangeRate")
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            MyBase.SetDoubleValueIfChanged("IFC4:IfcCurrencyRelationship.ExchangeRate", value)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property RateDateTime As String
        Get
            ' Held as a String. No date parsing happens in this class.
            Return MyBase.GetStringValue("IFC4:IfcCurrencyRelationship.RateDateTime")
        End Get
        Set(ByVal value As String)
            MyBase.SetStringValueIfChanged("IFC4:IfcCurrencyRelationship.RateDateTime", value)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: 
    ''' </summary
    Public Property RateSource As IfcLibraryInformation
        Get
            ' A referenced row that is not an IfcLibraryInformation reads as Nothing.
            Return TryCast(Ifc4.Factory.GetWrapper(MyBase.GetReferencedRow("IFC4:IfcCurrencyRelationship.RateSource")), IfcLibraryInformation)
        End Get
        Set(ByVal value As IfcLibraryInformation)
            ' value must not be Nothing, since its Row is read directly.
            MyBase.SetReferencedRow("IFC4:IfcCurrencyRelationship.RateSource", value.Row)
        End Set
    End Property


#End Region

End Class

End Namespace
