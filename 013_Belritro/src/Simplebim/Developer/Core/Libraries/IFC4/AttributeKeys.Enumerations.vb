Imports System.Collections.ObjectModel
Imports System.Reflection

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ' Added for part 015's IFC4 importer (CubeImporter.vb reads enumeration-valued attributes through it).
    Partial Public Class AttributeKeys

        ''' <summary>
        ''' The attribute keys whose values are IFC enumerations, each with the values known for it (none are listed here).
        ''' Built once from this class's PredefinedType_of_ constants (every IFC4 PredefinedType is an enumeration) into
        ''' attributeKeysByEntity. The importer's Boolean (it passes True) is not read: one caller does not tell its meaning.
        ''' </summary>
        Public Shared Function EnumerationAttributes(value As Boolean) As ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String))
            If attributeKeysByEntity Is Nothing Then
                Dim keys As New Dictionary(Of String, ReadOnlyCollection(Of String))
                For Each field As FieldInfo In GetType(AttributeKeys).GetFields(BindingFlags.Public Or BindingFlags.Static)
                    If field.IsLiteral AndAlso field.Name.StartsWith("PredefinedType_of_", StringComparison.Ordinal) Then
                        keys(CStr(field.GetRawConstantValue())) = New List(Of String)().AsReadOnly()
                    End If
                Next
                attributeKeysByEntity = New ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String))(keys)
            End If
            Return attributeKeysByEntity
        End Function

    End Class

End Namespace
