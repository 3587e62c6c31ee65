' Creates or updates a classification in the cube's classification collection, keyed by a string.
' Execute first checks its inputs and stops with False before changing anything when the key or
' name is blank, or when a non-blank parent key does not match an existing classification. An
' existing classification is renamed only if its name differs and is reparented only if a parent
' was found. Otherwise a new entry is added, either under the parent or with no parent. The
' command cannot be undone.
Option Strict On
Option Explicit On
Option Infer Off

#Region "Namespaces"
Imports System.Drawing

Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry2D
#End Region

Namespace Commands

    ''' <summary>
    ''' Adds a classification to the cube
    ''' </summary>
    Public Class AddClassification : Inherits CubeCommandBase

#Region "Fields"
        ''' <summary>
        ''' Looked up in the cube's classifications to decide between updating an existing entry and
        ''' adding a new one.
        ''' </summary>
        Private ReadOnly mClassificationKey As String
        Private ReadOnly mClassificationName As String
        ''' <summary>
        ''' A blank value means no parent, and that case is not treated as an error.
        ''' </summary>
        Private ReadOnly mParentClassificationKey As String
#End Region

#Region "Ctor"
        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="classificationKey">Classifcation Key</param>
        ''' <param name="classificationName">Classification Name</param>
        ''' <param name="parentClassificationKey">Parent Classification Key</param>
        Public Sub New(classificationKey As String,
                        classificationName As String,
                        parentClassificationKey As String)
            mClassificationKey = classificationKey
            mClassificationName = classificationName
            mParentClassificationKey = parentClassificationKey
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property ClassificationKey As String
            Get
                Return mClassificationKey
            End Get
        End Property
        Public ReadOnly Property ClassificationName As String
            Get
                Return mClassificationName
            End Get
        End Property
        Public ReadOnly Property ParentClassificationKey As String
            Get
                Return mParentClassificationKey
            End Get
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Returns True when the classification exists afterwards with the given name, and False on
        ''' invalid input or when the parent cannot be found.
        ''' </summary>
        Friend Function Execute(cube As Cube) As Boolean
            Dim classificationType As ClassificationBase = Nothing
            Dim parentClassificationType As ClassificationBase = Nothing
            If String.IsNullOrWhiteSpace(ClassificationKey) Then Return False
            If String.IsNullOrWhiteSpace(ClassificationName) Then Return False
            ' Given a parent key "P" that the cube does not hold, nothing is added or changed and
            ' the result is False.
            If Not String.IsNullOrWhiteSpace(ParentClassificationKey) Then
                If Not cube.Classifications.TryGetValue(ParentClassificationKey, parentClassificationType) Then
                    Return False
                End If
            End If
            ' Updates the existing entry in place instead of adding a duplicate key.
            If cube.Classifications.TryGetValue(ClassificationKey, classificationType) Then
                ' Name is different and will be updated
                If classificationType.Name <> ClassificationName Then
                    classificationType.SetName(ClassificationName)
                End If
                ' When the parent key is blank, the existing parent stays as it is rather than
                ' being cleared.
                If parentClassificationType IsNot Nothing Then
                    classificationType.SetParent(parentClassificationType)
                End If
            Else
                If parentClassificationType IsNot Nothing Then
                    ' Both Add overloads receive String.Empty as their third argument and differ
                    ' only in the parent or False passed last.
                    cube.Classifications.Add(ClassificationKey, ClassificationName, String.Empty, parentClassificationType)
                Else
                    cube.Classifications.Add(ClassificationKey, ClassificationName, String.Empty, False)
                End If
            End If
            ' Also returned when the key already existed with the same name and no parent was
            ' given, so a change is not guaranteed.
            Return True
        End Function
#End Region

#Region "IUndoable"
        ''' <summary>
        ''' No undo command is built, so Undo always returns Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property Undo() As CommandBase
            Get
                Return Nothing
            End Get
        End Property
#End Region
    End Class

End Namespace
