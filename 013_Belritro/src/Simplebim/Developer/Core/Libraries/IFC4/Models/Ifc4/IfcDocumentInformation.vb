Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Document information wrapper with no protected Boolean constructor. Subclasses must chain to
    ''' the row constructor or the model constructor.
    ''' </summary>
    Public Class IfcDocumentInformation
        Inherits IfcExternalInformation

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' This creates a new object in given table.
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' The row-less base constructor has already run. The table is attached by SetTable
            ' only at this point.
            Dim table = model.Tables(ENTITY_TABLE_INDEX)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' This property returns the Identification attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Identification As String
            Get
                Return GetStringValue(IdentificationProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IdentificationProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Name attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Name As String
            Get
                Return GetStringValue(NameProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(NameProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Description attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Description As String
            Get
                Return GetStringValue(DescriptionProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(DescriptionProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Location attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Location As String
            Get
                Return GetStringValue(LocationProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(LocationProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Purpose attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Purpose As String
            Get
                Return GetStringValue(PurposeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(PurposeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the IntendedUse attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property IntendedUse As String
            Get
                Return GetStringValue(IntendedUseProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(IntendedUseProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Scope attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Scope As String
            Get
                Return GetStringValue(ScopeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ScopeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Revision attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Revision As String
            Get
                Return GetStringValue(RevisionProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(RevisionProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the DocumentOwner attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property DocumentOwner As Ifc4Base
            Get
                ' The wrapper type comes from Factory, so callers must test its runtime type
                ' before using it as a specific kind of owner.
                Return Factory.GetWrapper(GetReferencedRow(DocumentOwnerProperty))
            End Get
            Set(value As Ifc4Base)
                ' The value must not be Nothing, because reading value.Row would throw
                ' NullReferenceException. There is no path here to clear the owner.
                SetReferencedRow(DocumentOwnerProperty, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Editors attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Editors As List(Of Ifc4Base)
            Get
                ' A new list is built on every read. Adding to or removing from the returned list
                ' does not change the model; assign the whole list back to store a change.
                Dim result = New List(Of Ifc4Base)()
                Dim list = GetReferencedRowList(EditorsProperty)

                ' A missing or empty stored list gives an empty result, never Nothing.
                If list IsNot Nothing AndAlso list.Count > 0 Then
                    Dim item As Ifc4Base = Nothing
                    For Each row As Row In list
                        item = Factory.GetWrapper(row)
                        ' Rows for which Factory returns no wrapper are skipped. The result can
                        ' therefore be shorter than the stored list.
                        If item IsNot Nothing AndAlso TypeOf item Is Ifc4Base Then
                            result.Add(item)
                        End If
                    Next
                End If

                Return result
            End Get
            Set(value As List(Of Ifc4Base))
                ' The setter replaces the whole Editors list and keeps the caller's order. Passing
                ' Nothing, or a list containing Nothing, throws NullReferenceException.
                Dim list = New List(Of Row)()
                For Each item As Ifc4Base In value
                    list.Add(item.Row)
                Next
                SetReferencedRowList(EditorsProperty, list)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the CreationTime attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property CreationTime As String
            Get
                ' CreationTime, LastRevisionTime, ValidFrom and ValidUntil are plain strings. No
                ' date parsing, format check or ordering check happens here.
                Return GetStringValue(CreationTimeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(CreationTimeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the LastRevisionTime attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property LastRevisionTime As String
            Get
                Return GetStringValue(LastRevisionTimeProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(LastRevisionTimeProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the ElectronicFormat attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property ElectronicFormat As String
            Get
                Return GetStringValue(ElectronicFormatProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ElectronicFormatProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the ValidFrom attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property ValidFrom As String
            Get
                Return GetStringValue(ValidFromProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ValidFromProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the ValidUntil attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property ValidUntil As String
            Get
                Return GetStringValue(ValidUntilProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ValidUntilProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Confidentiality attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Confidentiality As String
            Get
                Return GetStringValue(ConfidentialityProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ConfidentialityProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' This property returns the Status attribute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Status As String
            Get
                ' Status, like Confidentiality, is stored as free text. It is not checked against
                ' an enumeration.
                Return GetStringValue(StatusProperty)
            End Get
            Set(value As String)
                SetStringValueIfChanged(StatusProperty, value)
            End Set
        End Property

    End Class
End Namespace
