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

  #Region "Fields"

  Private Shared _cachedTempFolder As String
  Private Shared _cachedTempFolderIsExplicit As Boolean

  #End Region

  #Region "Properties"

  ''' <summary>
  ''' Gets the temporary folder of the current assembly version.
  ''' </summary>
  ''' <param name="createIfMissing">Whether missing folders are created.</param>
  ''' <returns>String</returns>
  Public Shared Function GetTempFolder(createIfMissing As Boolean) As String

    ' When _cachedTempFolderIsExplicit is set, _cachedTempFolder is returned without checking that it is non-empty or
    ' that the folder exists.
    If _cachedTempFolderIsExplicit Then

      Return _cachedTempFolder

    End If

    ' An earlier path is reused only while its folder still exists. Otherwise the path is
    ' rebuilt from the start.
    If String.IsNullOrEmpty(_cachedTempFolder) = False AndAlso Directory.Exists(_cachedTempFolder) Then

      Return _cachedTempFolder

    End If

    ' The path is built as LocalApplicationData\company\product\<assembly title>\<version>, for
    ' example ...\company\product\<title>\2.1.0.0. If createIfMissing is False, nothing is
    ' created but the path is still returned.
    _cachedTempFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)

    Dim strCompany As String = "company"

    _cachedTempFolder = Path.Combine(_cachedTempFolder, strCompany)

    EnsureFolder(_cachedTempFolder, createIfMissing)

    Dim strProduct As String = "product"

    _cachedTempFolder = Path.Combine(_cachedTempFolder, strProduct)

    EnsureFolder(_cachedTempFolder, createIfMissing)

    Dim myAssembly As Assembly = GetType(Cube).GetTypeInfo.Assembly
    Dim myAssemblyInfo As New AssemblyInfo(myAssembly)

    _cachedTempFolder = Path.Combine(_cachedTempFolder, myAssemblyInfo.Title)

    EnsureFolder(_cachedTempFolder, createIfMissing)

    Dim assemblyVersion As String = "1.0"

    If myAssembly IsNot Nothing Then

      assemblyVersion = myAssemblyInfo.Version.ToString

    End If

    _cachedTempFolder = Path.Combine(_cachedTempFolder, assemblyVersion)

    EnsureFolder(_cachedTempFolder, createIfMissing)

    Return _cachedTempFolder

  End Function

  ''' <summary>
  ''' Creates the folder if requested and reports whether it exists.
  ''' </summary>
  ''' <returns>Boolean</returns>
  Private Shared Function EnsureFolder(folder As String, createIfMissing As Boolean) As Boolean

    ' With createIfMissing False, this returns False without checking whether the folder exists.
    If createIfMissing = False Then

      Return False

    End If

    If New DirectoryInfo(folder).Exists Then

      Return True

    End If

    Directory.CreateDirectory(folder)

    ' The result reports whether the folder exists after the create call.
    Return New DirectoryInfo(folder).Exists

  End Function

#End Region

#Region "Suspendable Events"

  ''' <summary>
  ''' Suspends sending of events and notifications.
  ''' </summary>
  Public Sub SuspendEvents()

    Me.ThrowIfDisposed()

    ' This is a plain flag, not a counter, so one ResumeEvents call undoes any number of
    ' SuspendEvents calls.
    Me._eventsSuspended = True

  End Sub

  ''' <summary>
  ''' Resumes sending of events and notifications.
  ''' </summary>
  Public Sub ResumeEvents()

    Me.ThrowIfDisposed()

    Me._eventsSuspended = False

  End Sub

  ''' <summary>
  ''' Indicates whether sending of events and notifications is suspended.
  ''' </summary>
  ''' <returns>Boolean</returns>
  Public ReadOnly Property IsSuspendedEvents As Boolean
    Get

      Me.ThrowIfDisposed()

      Return Me._eventsSuspended

    End Get
  End Property

#End Region

#Region "Purging"


  ''' <summary>
  ''' Removes (purges) not used classifications from the cube.
  ''' </summary>
  Public Sub PurgeClassifications()

    Dim usedClassifications As HashSet(Of ClassificationBase)
    Dim idsToDelete As HashSet(Of Integer)

    Me.ThrowIfDisposed()

    'Pass 0: Identify all used Classifications.

    usedClassifications = New HashSet(Of ClassificationBase)

    For Each mod1 In Me.Models

      For Each class1 In mod1.Classifications

        'If the Classification is not already in used Classifications list ...
        If usedClassifications.Contains(class1) = False Then

          'then add this Classification to the list.

          usedClassifications.Add(class1)

        End If

      Next class1

      For Each group In mod1.GroupCategories

        If usedClassifications.Contains(group.Classification) = False Then

          usedClassifications.Add(group.Classification)

        End If

      Next group

      For Each group In mod1.Groups

        ' Row groups without a classification add nothing.
        If group.HasClassification _
        AndAlso usedClassifications.Contains(group.Classification) = False Then

          usedClassifications.Add(group.Classification)

        End If

      Next group

    Next mod1

    ' Walk up each used classification's parent chain so that ancestors of a used classification
    ' are kept too. The loop runs over a ToList snapshot because the set gains entries inside
    ' it, and adding to a HashSet while enumerating it throws. The walk stops at the first
    ' parent already in the set, because that parent's chain is covered by its own walk.
    For Each class1 In usedClassifications.ToList()

      Dim r As ClassificationBase = class1

      While r.Parent IsNot Nothing

        If usedClassifications.Contains(r.Parent) Then

          Exit While

        End If

        usedClassifications.Add(r.Parent)

        r = r.Parent

      End While

    Next class1

    'Pass 1: Identify all unused Classifications.

    idsToDelete = New HashSet(Of Integer)

    For Each app In Me.Classifications

      If usedClassifications.Contains(app) = False Then

        idsToDelete.Add(app.GetKey)

      End If

    Next app

    'Pass 2: Purge unused Classifications.

    For Each i In idsToDelete

      ' Removal waits until the scan is done so Classifications is never changed while it is
      ' being enumerated.
      Me.Classifications.Remove(i)

    Next i

  End Sub

#End Region

#Region "IDisposable"

  ''' <summary>
  ''' Indicates whether the Cube is disposed.
  ''' </summary>
  ''' <returns>Boolean</returns>
  Public ReadOnly Property IsDisposed As Boolean
    Get

      Return Me._isDisposed

    End Get
  End Property

#End Region

End Class
