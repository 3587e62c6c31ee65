' Describes a cube identity that is bound to a named property in a property set, with the
' property's IFC type kept alongside it. Validity adds the set and property names to the base
' key-and-name check. The constructor stores the three property texts unchanged after the base
' constructor has handled the shared fields.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace TemplateItem
    Public Class AddPropertySetIdentityToCube
        Inherits AddIdentityToCubeBase

        Public ReadOnly Property PropertySetNameValue As String
        Public ReadOnly Property PropertyNameValue As String
        Public ReadOnly Property PropertyIfcTypeValue As String

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If Not MyBase.IsValid Then Return False
                ' Both names are needed to locate the property; the IFC type may stay empty.
                If String.IsNullOrEmpty(PropertySetNameValue) OrElse
                    String.IsNullOrEmpty(PropertyNameValue) Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Reduces every measure type to the measure column type and passes other types to
        ''' DefinedTypes for resolution; a Nothing argument throws at ToLower.
        ''' </summary>
        Private Function TryGetColumnTypeOrIfcType(propertyIfcType As String) As String
            Dim resolvedType As String
            ' The match is case-insensitive: "IfcLengthMeasure" maps to the upper-cased name of
            ' ColumnType.MeasureValue.
            If propertyIfcType.ToLower.Contains("measure") Then
                resolvedType = ColumnType.MeasureValue.ToString.ToUpper
            Else
                resolvedType = DefinedTypes.GetResolvedType(propertyIfcType)
            End If
            Return resolvedType
        End Function

        Public Sub New(identitySourceKey As String, identityKey As String, name As String, description As String, reference As String, propertySetName As String, propertyName As String, propertyIfcType As String)
            MyBase.New(identitySourceKey, identityKey, name, description, reference)
            _PropertySetNameValue = propertySetName
            _PropertyNameValue = propertyName
            _PropertyIfcTypeValue = propertyIfcType
        End Sub
    End Class
End Namespace
