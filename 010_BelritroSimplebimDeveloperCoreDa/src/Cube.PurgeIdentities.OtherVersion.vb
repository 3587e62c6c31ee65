#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.IO
Imports System.Reflection

#End Region

''' <summary>
''' Core DC class of a cube with data.
''' </summary>
Partial Public NotInheritable Class Cube
    Implements IWithAppearance3D, IWithAppearance2D, IDisposable

  ''' <summary>
  ''' Removes (purges) not used identities from the cube.
  ''' </summary>
  Public Sub PurgeIdentities()

    Dim usedIdentities As HashSet(Of IdentityBase)
    Dim idsToDelete As HashSet(Of Integer)

    Me.ThrowIfDisposed()

    'Pass 0: Collect all Identities.

    usedIdentities = New HashSet(Of IdentityBase)

    For Each i In Me.Identities

      If Me.Identities(i.Id) IsNot Nothing Then

        usedIdentities.Add(i)

      End If

    Next i

    'Pass 1: Identify Identities not used by any RowGroupCategory.

    Dim unusedModels As New HashSet(Of IdentityBase)

    For Each app In usedIdentities

      Dim used As Boolean = False

      For Each mod1 In Me.Models

        For Each model2DGC In mod1.GroupCategories

          If model2DGC.Identification.Id = app.Id Then

            used = True

            Exit For

          End If

        Next model2DGC

        If used Then

          Exit For

        End If

      Next mod1

      If used = False Then

        unusedModels.Add(app)

      End If

    Next app

    'Pass 2: Identify Identities not used by any RowGroup.

    idsToDelete = New HashSet(Of Integer)

    ' An identity's id is deleted only when no RowGroupCategory points to it through
    ' Identification (pass 1) and no RowGroup points to it through Primary (pass 2).
    For Each m In unusedModels

      Dim used As Boolean = False

      For Each mod1 In Me.Models

        For Each group In mod1.Groups

          If group.Primary.Id = m.Id Then

            used = True

            Exit For

          End If

        Next group

        If used Then

          Exit For

        End If

      Next mod1

      If used = False Then

        idsToDelete.Add(m.Id)

      End If

    Next m

    'Pass 3: Purge unused Identities.

    For Each i In idsToDelete

      ' Removal waits until all passes are done so Identities is never changed while it is being
      ' enumerated.
      Me.Identities.Remove(i)

    Next i

  End Sub

End Class
