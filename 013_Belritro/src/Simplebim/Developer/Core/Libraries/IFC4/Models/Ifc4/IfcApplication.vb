Option Strict Off
Option Explicit On


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

''' <summary>
''' Entity <c>IfcApplication</c>
''' </summary>
''' 
''' <remarks>
''' IfcApplication (<see cref="Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Ifc4Base"/>)
''' The application entity holds the information about the application in which the model has been created: its developer, version, full name and identifier.
''' </remarks>
Public Class IfcApplication
    Inherits Ifc4Base

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcApplication"/>  from <see cref="DataCube.DataModel.Row"/>
    ''' </summary>
    ''' <param name="row">The row to construct the object from</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of <see cref="IfcApplication"/> 
    ''' </summary>
    ''' <param name="model">The model to construct the object in</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")>
    Public Sub New(model As DataCube.DataModel.Model)
        ' No base overload is named, so the parameterless base constructor runs before the table
        ' is bound.
        Dim table As DataCube.DataModel.Table = model.Tables("Ifc4IfcApplication")
        SetTable(table, False)
    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Gets or sets the application developer.
    ''' </summary>
    ''' <value> The application developer. </value>
    Public Property ApplicationDeveloper As IfcOrganization
        Get
            ' Only an IfcOrganization is returned. A missing reference or a row of another type
            ' reads as Nothing.
            Dim ifcCore = Me.Factory.GetWrapper(GetReferencedRow("ApplicationDeveloper"))
            If ifcCore IsNot Nothing AndAlso TypeOf ifcCore Is IfcOrganization Then
                Return CType(ifcCore, IfcOrganization)
            End If
            Return Nothing
        End Get
        Set(value As IfcOrganization)
            ' value must not be Nothing, because its Row is read before the reference is stored.
            SetReferencedRow("ApplicationDeveloper", value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the application version.
    ''' </summary>
    ''' <value> The application version. </value>
    Public Property Version() As String
        Get
            ' Version is kept as the text given. No format is imposed or compared here.
            Return Me.GetStringValue("Version")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Version", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the application’s full name.
    ''' </summary>
    ''' <value> The application’s full name. </value>
    Public Property ApplicationFullName() As String
        Get
            Return Me.GetStringValue("ApplicationFullName")
        End Get
        Set(value As String)
            SetStringValueIfChanged("ApplicationFullName", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the application identifier.
    ''' </summary>
    ''' <value> The application identifier. </value>
    Public Property ApplicationIdentifier() As String
        Get
            ' The identifier is free text. Uniqueness across applications is not checked in this
            ' class.
            Return Me.GetStringValue("ApplicationIdentifier")
        End Get
        Set(value As String)
            SetStringValueIfChanged("ApplicationIdentifier", value)
        End Set
    End Property

#End Region

End Class
End Namespace
