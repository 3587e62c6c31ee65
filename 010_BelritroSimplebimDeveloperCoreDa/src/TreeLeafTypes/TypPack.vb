' Holds a tree leaf's object type name with a list of integer property entries, which callers fill
' through the exposed Properties list.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Imports jalroNia.Core.Application
Imports jalroNia.Core.DataCube.DataCubeEnums
Imports jalroNia.Core.Math
Imports jalroNia.Core.Decimator

Namespace Global.TreeLeafTypes
Friend Class TypPack
'Содержит информацию о типах объектов листа дерева. 
    Private m_name As Object
    Private m_properties As List(Of Integer)
    'Останется List, объединение не работает из-за назначения имен при добавлении в лист.
    Friend Sub New(ByVal name As String)

    End Sub
    Friend Sub New(ByVal name As String, ByVal n As Integer)
        m_name = name
        ' n only sets the initial capacity, so the list starts empty.
        m_properties = New List(Of Integer)(n)
    End Sub

    Friend Property Name As String
        Get
            ' Only String values are ever assigned to m_name here, so this cast succeeds.
            Return DirectCast(m_name, String)
        End Get
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property

    Friend ReadOnly Property Properties As List(Of Integer)
        Get
            ' Returns the stored list itself, so callers' additions change this pack.
            Return m_properties
        End Get
    End Property

End Class
End Namespace
