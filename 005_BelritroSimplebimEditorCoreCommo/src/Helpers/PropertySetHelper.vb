' Resolves property set display names for a model column or a view group column from identity
' metadata. The column TryGet overloads scan identities through the identity overload and stop at
' the first hit. The special-name functions look for a special property kind and otherwise fall
' back to the derived or other label. Keys and codes come from application settings.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Helpers
    Public Class PropertySetHelper

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Returns True for the first identity, in column order, that has a property set entry. On
        ''' False, the ByRef argument is left as the caller passed it.
        ''' </summary>
        Public Shared Function TryGetPropertySetName(column As ColumnBase, ByRef propertySet As String) As Boolean

            Dim psetName As String = Nothing

            For Each identity In column.Identities
                If TryGetPropertySetName(identity, psetName) Then
                    propertySet = psetName
                    Return True
                End If
            Next

            Return False

        End Function


        ''' <summary>
        ''' Same search as the ColumnBase overload, but over the view group column's AllIdentities.
        ''' </summary>
        Public Shared Function TryGetPropertySetName(column As RowViewGroupColumn, ByRef propertySet As String) As Boolean

            Dim psetName As String = Nothing

            For Each identity In column.AllIdentities
                If TryGetPropertySetName(identity, psetName) Then
                    propertySet = psetName
                    Return True
                End If
            Next

            Return False

        End Function


        Public Shared Function TryGetPropertySetName(identity As IdentityBase, ByRef propertySet As String) As Boolean

            Dim psetName As String = Nothing

            ' When an identity carries both keys, the known property set key wins over the
            ' unknown-set key. False is returned only when neither key is present.
            If identity.Metadata.TryGetValue(My.Settings.Default.MetadataKeyPropertySet, psetName) Then
                propertySet = psetName
                Return True
            ElseIf identity.Metadata.TryGetValue(My.Settings.Default.MetadataKeyUnknownPropertySet, psetName) Then
                propertySet = psetName
                Return True
            Else
                Return False
            End If

        End Function

        Public Shared Function GetSpecialPropertySetName(column As ColumnBase) As String

            Dim psetName As String = GetSpecialPropertySetName(column.Identities)
            ' A blank result means no identity had a recognized special kind, so the column's
            ' classifications decide between the derived and the other label.
            If String.IsNullOrWhiteSpace(psetName) Then

                If column.Classifications.Contains(My.Settings.Default.MetadataCodeAdditionalPropertiesClassification) Then
                    Return My.Resources.DerivedProperties
                Else
                    Return My.Resources.OtherProperties
                End If

            End If

            Return psetName

        End Function

        Public Shared Function GetSpecialPropertySetName(column As RowViewGroupColumn) As String

            Dim psetName As String = GetSpecialPropertySetName(column.AllIdentities)
            ' Unlike the ColumnBase overload, this one does not check classifications, so a blank
            ' result always becomes the other label.
            If String.IsNullOrWhiteSpace(psetName) Then
                Return My.Resources.OtherProperties
            End If

            Return psetName

        End Function

        Public Shared Function GetSpecialPropertySetName(items As IEnumerable(Of IdentityBase)) As String

            ' Items are checked in order, and each item's kinds in the order type, material, own
            ' class. For example, if the first identity has no special kind and the second is
            ' marked material, the material label is returned.
            For Each item In items

                If item.Metadata.ContainsValue(My.Settings.Default.MetadataKeySpecialPropertyKind, My.Settings.Default.MetadataValueTypeProperties) Then
                    Return My.Resources.TypeProperties
                End If
                If item.Metadata.ContainsValue(My.Settings.Default.MetadataKeySpecialPropertyKind, My.Settings.Default.MetadataValueMaterialProperties) Then
                    Return My.Resources.MaterialProperties
                End If
                If item.Metadata.ContainsValue(My.Settings.Default.MetadataKeySpecialPropertyKind, My.Settings.Default.MetadataValueOwnClassProperties) Then
                    Return My.Resources.DirectProperties
                End If

            Next

            ' Returns an empty string rather than Nothing, so the callers' IsNullOrWhiteSpace test
            ' catches it.
            Return String.Empty

        End Function

        ''' <summary>
        ''' Repeats the special-kind search over AllIdentities, then checks the classifications of
        ''' the underlying model columns before falling back to the other label.
        ''' </summary>
        Public Shared Function GetDirectPropertyName(column As RowViewGroupColumn) As String

            For Each item In column.AllIdentities
                If item.Metadata.ContainsValue(My.Settings.Default.MetadataKeySpecialPropertyKind, My.Settings.Default.MetadataValueTypeProperties) Then
                    Return My.Resources.TypeProperties
                End If
                If item.Metadata.ContainsValue(My.Settings.Default.MetadataKeySpecialPropertyKind, My.Settings.Default.MetadataValueMaterialProperties) Then
                    Return My.Resources.MaterialProperties
                End If
                If item.Metadata.ContainsValue(My.Settings.Default.MetadataKeySpecialPropertyKind, My.Settings.Default.MetadataValueOwnClassProperties) Then
                    Return My.Resources.DirectProperties
                End If

            Next


            For Each cView In column.ColumnViews
                ' Uses ContainsDirectly, where the ColumnBase overload of
                ' GetSpecialPropertySetName uses Contains. The first column view whose model
                ' column matches yields the derived label.
                If cView.ModelColumn.Classifications.ContainsDirectly(My.Settings.Default.MetadataCodeAdditionalPropertiesClassification) Then
                    Return My.Resources.DerivedProperties
                End If
            Next

            Return My.Resources.OtherProperties

        End Function

    End Class

End Namespace
