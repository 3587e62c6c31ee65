Option Strict Off
Option Explicit On


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Entity <c>IfcApproval</c>
''' </summary>
''' 
''' <remarks>
''' IfcApproval (<see cref="Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Ifc4Base"/>)
''' IfcApproval can be used for the communication of a design approval or other project related approval. 
''' </remarks>
Public Class IfcApproval
    Inherits Ifc4Base

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcApproval"/>  from <see cref="DataCube.DataModel.Row"/>
    ''' </summary>
    ''' <param name="row">The row to construct the object from</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcApproval"/> 
    ''' </summary>
    ''' <param name="model">The model to construct the object in</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(model As DataCube.DataModel.Model)
        ' No base overload is named, so the parameterless base constructor runs before the table
        ' is bound.
        Dim table As DataCube.DataModel.Table = model.Tables("Ifc4IfcApproval")
        SetTable(table, False)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Gets or sets the identifier.
    ''' </summary>
    ''' <value> The identifier. </value>
    Public Property Identifier() As String
        Get
            Return Me.GetStringValue("Identifier")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Identifier", value)
        End Set
    End Property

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
    ''' Gets or sets the time of approval.
    ''' </summary>
    ''' <value> The time of approval. </value>
    Public Property TimeOfApproval() As String
        Get
            ' The time is held as text. This class does not parse it.
            Return Me.GetStringValue("TimeOfApproval")
        End Get
        Set(value As String)
            SetStringValueIfChanged("TimeOfApproval", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the status.
    ''' </summary>
    ''' <value> The status. </value>
    Public Property Status() As String
        Get
            ' Status, Level and Qualifier are free text. No set of allowed values is enforced
            ' here.
            Return Me.GetStringValue("Status")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Status", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the level.
    ''' </summary>
    ''' <value> The level. </value>
    Public Property Level() As String
        Get
            Return Me.GetStringValue("Level")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Level", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the qualifier.
    ''' </summary>
    ''' <value> The qualifier. </value>
    Public Property Qualifier() As String
        Get
            Return Me.GetStringValue("Qualifier")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Qualifier", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the requesting approval.
    ''' </summary>
    ''' <value> The requesting approval. </value>
    Public Property RequestingApproval As Ifc4Base
        Get
            ' There is no type check here, unlike the typed references. Whatever wrapper the
            ' factory returns is handed back, so callers must test its type themselves.
            Return Me.Factory.GetWrapper(GetReferencedRow("RequestingApproval"))
        End Get
        Set(value As Ifc4Base)
            ' value must not be Nothing, because its Row is read before the reference is stored.
            ' Any entity type is accepted.
            SetReferencedRow("RequestingApproval", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the giving approval.
    ''' </summary>
    ''' <value> The giving approval. </value>
    Public Property GivingApproval As Ifc4Base
        Get
            ' There is no type check here either. The factory's wrapper is returned as it is, of
            ' whatever entity type the row holds.
            Return Me.Factory.GetWrapper(GetReferencedRow("GivingApproval"))
        End Get
        Set(value As Ifc4Base)
            ' value must not be Nothing, because its Row is read first. Any entity type is
            ' accepted.
            SetReferencedRow("GivingApproval", value.Row)
        End Set
    End Property

#End Region

End Class
End Namespace
