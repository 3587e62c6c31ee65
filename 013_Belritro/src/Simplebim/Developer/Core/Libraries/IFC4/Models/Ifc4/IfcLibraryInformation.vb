Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Describes an external library by name, version, publisher, date and location;
    ''' IfcLibraryReference rows point to it through ReferencedLibrary.
    ''' </summary>
    Public Class IfcLibraryInformation
        Inherits IfcExternalInformation

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLibraryInformation with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLibraryInformation table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLibraryInformation class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Attaches the new instance to the IfcLibraryInformation table, which must exist in
            ' the model under this name.
            SetTable(model.Tables("IfcLibraryInformation"), False)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the Name (attribute). The name given to the library when referred to in this model.
        ''' </summary>
        Public Property Name() As String
            Get
                Return GetStringValue("Name")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Name", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Version (attribute). The revision number or label assigned to the library.
        ''' </summary>
        Public Property Version() As String
            Get
                Return GetStringValue("Version")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Version", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Publisher (attribute). The identification of who created the library.
        ''' </summary>
        Public Property Publisher() As Ifc4Base
            Get
                ' Returns whatever wrapper the factory builds for the referenced row, with no type
                ' check, so callers must test the type themselves.
                Return Factory.GetWrapper(GetReferencedRow("Publisher"))
            End Get
            Set(value As Ifc4Base)
                ' Value must not be Nothing: .Row is read from it, so Nothing throws a
                ' NullReferenceException.
                SetReferencedRow("Publisher", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the VersionDate (attribute). The date that the version of the library was published.
        ''' </summary>
        Public Property VersionDate() As String
            Get
                ' VersionDate is read and written as a string, not a date type, so parsing and
                ' format are left to the caller.
                Return GetStringValue("VersionDate")
            End Get
            Set(value As String)
                SetStringValueIfChanged("VersionDate", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Location (attribute). Information as to where the library can be found. For example, paper libraries would specify their location to be found. For electronic libraries the directory path on the current machine is specified (normally with the Description given as where found on the current machine). Where the library information is provided by a document, the location specified is the collection of URLs.
        ''' </summary>
        Public Property Location() As String
            Get
                Return GetStringValue("Location")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Location", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Description (attribute). Additional description information relating to provision of the library information.
        ''' </summary>
        Public Property Description() As String
            Get
                Return GetStringValue("Description")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Description", value)
            End Set
        End Property
    End Class

End Namespace
