Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Reference into a library described by IfcLibraryInformation; identification attributes come
    ''' from IfcExternalReference.
    ''' </summary>
    Public Class IfcLibraryReference
        Inherits IfcExternalReference

#Region "Constructors"
        ''' <summary>
        ''' Initializes an instance of the IfcLibraryReference with the given row. Use this constructor 
        ''' if you are adding instance data to an existing model.
        ''' </summary>
        ''' <param name="row">Row of an IfcLibraryReference table.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of IfcLibraryReference class and adds it to supplied model. Use this constructor
        ''' if you are creating a new model from scratch.
        ''' </summary>
        ''' <param name="model">Model to which the instance will be added.</param>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Table lookup is by name, so the string must match the model's table name.
            SetTable(model.Tables("IfcLibraryReference"), False)
        End Sub
#End Region

        ''' <summary>
        ''' Gets or sets the Description (attribute). The description of the reference.
        ''' </summary>
        Public Property Description() As String
            Get
                Return GetStringValue("Description")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Description", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Language (attribute). A string that identifies the language of the IfcLibraryReference's content (if the content is a document).
        ''' </summary>
        Public Property Language() As String
            Get
                Return GetStringValue("Language")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Language", value)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the ReferencedLibrary (attribute).
        ''' </summary>
        Public Property ReferencedLibrary() As IfcLibraryInformation
            Get
                Dim wrp = Factory.GetWrapper(GetReferencedRow("ReferencedLibrary"))
                ' Returns Nothing both when no row is referenced and when the row wraps a type
                ' other than IfcLibraryInformation, so the two cases look the same to callers.
                If (wrp IsNot Nothing AndAlso TypeOf wrp Is IfcLibraryInformation) Then
                    Return TryCast(wrp, IfcLibraryInformation)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcLibraryInformation)
                ' Nothing throws a NullReferenceException here, because .Row is read from the
                ' value before the reference is set.
                SetReferencedRow("ReferencedLibrary", value.Row)
            End Set
        End Property
    End Class

End Namespace
