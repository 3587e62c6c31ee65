Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Partial Public NotInheritable Class Cube
    Implements ReferenceGeometry.IWithAppearance3D
    Implements IDisposable

    Private _sources As CubeIdentificationSourceCollection
    Private _transparentAppearance As ReferenceGeometry.Appearance3D
    Private _opaqueAppearance As ReferenceGeometry.Appearance3D
    Private _appearances As ReferenceGeometry.Appearance3DCollection
    Private _licensing As Licensing
    Private _metadatas As MetadataCollection
    Private _purged As Boolean
    Private _checkForPurge As Boolean
    Private _disposed As Boolean

    Public Sub PurgeIdentities()

        Dim q As System.Collections.Generic.HashSet(Of Integer)

        Dim hs1 As System.Collections.Generic.HashSet(Of Identification.IdentityBase)
        Dim hs2 As System.Collections.Generic.HashSet(Of Identification.IdentityBase)

        Dim idx As Identification.IdentityBase

        Dim rc0 As DataModel.RowGroupCategory
        Dim rg0 As DataModel.RowGroupBase
        Dim key As Integer
        Dim isused As Boolean

        ' Purging a disposed cube throws ObjectDisposedException.
        Me.ThrowIfDisposed()

        hs2 = New HashSet(Of Identification.IdentityBase)

        For Each idx In Me.Identities
            If Me.Identities.Contains(idx.Key) Then
                hs2.Add(idx)
            End If
        Next

        hs1 = New HashSet(Of Identification.IdentityBase)

        For Each idx In hs1
            isused = False
            For Each m In Me.Models
                For Each rc0 In m.RowGroupCategories
                    If rc0.Identifier = idx.Identifier Then
                        isused = True
                        Exit For
                    End If
                Next
                If isused Then
                    Exit For
                End If
            Next
            If Not isused Then
                hs1.Add(idx)
            End If
        Next

        q = New HashSet(Of Integer)

        For Each idx In hs1
            isused = False
            For Each m In Me.Models
                For Each rg0 In m.RowGroups
                    If rg0.Identifier = idx.Identifier Then
                        isused = True
                        Exit For
                    End If
                Next
                If isused Then
                    Exit For
                End If
            Next
            ' An identity key is queued only when no row group in any model has the same
            ' Identifier.
            If Not isused Then
                q.Add(idx.Key)
            End If
        Next

        ' Removal happens after the scan so Identities is not changed while it is enumerated.
        For Each key In q
            Me.Identities.Remove(key)
        Next

    End Sub

    Public Sub PurgeClassifications()

        Dim c As Identification.ClassificationBase

        Dim q As System.Collections.Generic.HashSet(Of Integer)
        Dim hs1 As System.Collections.Generic.HashSet(Of Identification.ClassificationBase)
        Dim key As Integer
        Dim p As Identification.ClassificationBase
        Dim rc0 As DataModel.RowGroupCategory


        Dim rg0 As DataModel.RowGroupBase

        Me.ThrowIfDisposed()

        hs1 = New HashSet(Of Identification.ClassificationBase)

        For Each m In Me.Models

            For Each c In m.Classifications
                If (Not hs1.Contains(c)) Then
                    hs1.Add(c)
                End If
            Next


            For Each rc0 In m.RowGroupCategories
                If Not hs1.Contains(rc0.Classification) Then
                    hs1.Add(rc0.Classification)
                End If
            Next

            For Each rg0 In m.RowGroups
                ' Row groups without a classification add nothing to the kept set.
                If rg0.HasClassification Then
                    If Not hs1.Contains(rg0.Classification) Then
                        hs1.Add(rg0.Classification)
                    End If
                End If
            Next

        Next

        ' Walk a snapshot because parents are added to hs1 inside the loop, and a HashSet cannot
        ' be changed while it is being enumerated.
        For Each c In hs1.ToArray()
            p = c
            Do While p.HasParent
                ' Stop climbing at a parent that is already kept. Its own ancestors are either
                ' already added or will be added when the snapshot reaches it. For a chain A > B >
                ' C with C used, B and A get added; a used sibling of C then stops at B.
                If hs1.Contains(p.Parent) Then
                    Exit Do
                End If
                hs1.Add(p.Parent)
                p = p.Parent
            Loop
        Next

        ' Keys are collected first and removed afterwards, so Classifications is not changed while
        ' it is enumerated.
        q = New HashSet(Of Integer)

        ' A classification is removed only if no model uses it directly or through a descendant.
        For Each c In Me.Classifications
            If Not hs1.Contains(c) Then
                q.Add(c.Key)
            End If
        Next

        For Each key In q
            Me.Classifications.Remove(key)
        Next

    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me._disposed
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose

        ' Repeated calls return at once, so ApplicationClosing and an explicit Dispose can both
        ' run.
        If Me.IsDisposed Then
            Return
        End If

        ' A purged cube is only marked disposed and its collections are not released here.
        If Me._purged Then
            Me._disposed = True
            Return
        End If

        Me._models.Dispose()
        Me._models = Nothing

        Me._sources.Dispose()
        Me._sources = Nothing

        Me._identities.Dispose()
        Me._identities = Nothing

        Me._classifications.Dispose()
        Me._classifications = Nothing

        Me._transparentAppearance.Dispose()
        Me._transparentAppearance = Nothing

        Me._opaqueAppearance.Dispose()
        Me._opaqueAppearance = Nothing

        Me._appearances.Dispose()
        Me._appearances = Nothing

        Me._referenceGeometries.Dispose()
        Me._referenceGeometries = Nothing

        Me._licensing.Dispose()
        Me._licensing = Nothing

        Me._metadatas.Dispose()
        Me._metadatas = Nothing

        ' From here on, ThrowIfDisposed makes both purge methods throw.
        Me._disposed = True

        If Me._checkForPurge Then
            Return
        End If

        If Me._disposed Then
            Return
        End If

        RaiseEvent Disposed(Me, New EventArgs())

    End Sub

    Public Sub ApplicationClosing()

        Me.Dispose()

    End Sub

    Private Sub ThrowIfDisposed()
        If Me.IsDisposed Then
            Throw New ObjectDisposedException(GetType(Cube).FullName)
        End If
    End Sub

End Class
