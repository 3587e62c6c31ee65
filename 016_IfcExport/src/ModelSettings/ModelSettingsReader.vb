' Holds a string key/value module configuration and reads a schema name and an IFC version from
' it. AttachModel stores a model and checks once whether its metadata contains one fixed key/value
' pair. GetIfcVersion maps a configured string to IFC2X3, IFC4 or Unknown. It resolves that value
' on its first call only, so any configuration change made after that call has no effect on the
' result.
Option Strict On
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4

Namespace ModelSettings

    Friend Class ModelSettingsReader
        ''' <summary>
        ''' Each reader owns one configuration, and GetConfiguration hands out that same instance so
        ''' callers can fill it.
        ''' </summary>
        Dim configuration As New Belritro.Simplebim.Developer.Core.ModuleConfiguration()

        Dim currentModel As DataCube.DataModel.Model
        Dim metadataMatched As Boolean
        Dim versionResolved As Boolean
        ''' <summary>
        ''' Only valid once versionResolved is True.
        ''' </summary>
        Dim cachedVersion As IfcVersion

        Friend Sub AttachModel(ByVal model As DataCube.DataModel.Model)
            currentModel = model
            ' Checked once, when the model is attached, so later metadata edits are not seen.
            ' Until AttachModel runs, IsMetadataMatched stays False.
            metadataMatched = currentModel.Metadata.ContainsValue(StringPool.StringTable.GetString(1616), StringPool.StringTable.GetString(1636))
        End Sub

        Friend Function GetConfiguration() As ModuleConfiguration
            Return configuration
        End Function

        Friend Function GetSchemaName() As String
            Dim value As String = String.Empty

            ' When the key is missing, value is returned as TryGetValue leaves it. When the key is
            ' present, the value is passed through the format string.
            If Not configuration.TryGetValue(StringPool.StringTable.GetString(1656), value) Then
                Return value
            End If
            Return String.Format(StringPool.StringTable.GetString(1678), value)
        End Function

        Friend Sub SetSchemaName(ByVal value As String)
            ' A blank or whitespace-only name removes the key instead of storing it.
            If Not String.IsNullOrWhiteSpace(value) Then
                configuration.Add(StringPool.StringTable.GetString(1656), value)
            Else
                configuration.Remove(StringPool.StringTable.GetString(1656))
            End If
        End Sub

        Friend ReadOnly Property IsMetadataMatched() As Boolean
            Get
                Return metadataMatched
            End Get
        End Property

        Friend Function GetIfcVersion() As IfcVersion
            Dim version As String = String.Empty

            ' Once set, the flag is never cleared. For example, a first call with no version key
            ' locks in Unknown, even if the key is added later.
            If Not versionResolved Then
                versionResolved = True
                If Not configuration.TryGetValue(StringPool.StringTable.GetString(1694), version) Then
                    cachedVersion = IfcVersion.Unknown
                ElseIf version.Equals(StringPool.StringTable.GetString(1718), StringComparison.OrdinalIgnoreCase) Then
                    cachedVersion = IfcVersion.IFC2X3
                ElseIf version.Equals(StringPool.StringTable.GetString(1734), StringComparison.OrdinalIgnoreCase) Then
                    cachedVersion = IfcVersion.IFC4
                Else
                    cachedVersion = IfcVersion.Unknown
                End If
            End If
            Return cachedVersion
        End Function

    End Class

End Namespace
