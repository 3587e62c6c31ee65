Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

#Region " KeyValueList "

    ''' <summary>
    ''' Represents a serialized reference value as a pair of key and value.
    ''' </summary>
    Friend NotInheritable Class KeyValueList
        Inherits KeyValueListBase

        ''' <summary>
        ''' Stays Nothing until the first Add, so every reader must test for Nothing first.
        ''' </summary>
        Private mValues As ReferenceValueList

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="KeyValueList"/>.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

#End Region

#Region " Internal functions "

        ''' <summary>
        ''' Shadows the base Add, creates the list on first use and returns the same list instance
        ''' on every later call.
        ''' </summary>
        Friend Shadows Function Add(ByVal value As Int32) As ReferenceValueList
            If Me.mValues Is Nothing Then
                Me.mValues = New ReferenceValueList
            End If
            Call Me.mValues.Add(value)
            Return Me.mValues
        End Function

        ''' <summary>
        ''' Returns False before any Add instead of reading a Nothing list.
        ''' </summary>
        Friend Function ContainsReference(ByVal value As Int32) As Boolean
            Return Me.mValues IsNot Nothing AndAlso Me.mValues.Contains(value)
        End Function

#End Region

    End Class

#End Region

#Region " KeyValueRelationList "

    ''' <summary>
    ''' Represents a serialized list of <see cref="KeyValueList"/>.
    ''' </summary>
    Friend NotInheritable Class KeyValueRelationList
        Inherits KeyValueRelationListBase(Of KeyValueList)

#Region " Constructors "

        ''' <summary>
        ''' Initializes new instance of a type <see cref="KeyValueRelationList"/>.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

#End Region

#Region " Internal functions "

        ''' <summary>
        ''' The value goes into the entry that BaseAdd returns for the key, and the caller gets that
        ''' entry's list back.
        ''' </summary>
        Friend Shadows Function Add(ByVal key As Int32, ByVal value As Int32) As ReferenceValueList
            Return Me.BaseAdd(key).Add(value)
        End Function

        Friend Function ContainsReference(ByVal reference As Int32) As Boolean
            ' True when any entry holds the reference; an empty collection gives False, and every
            ' entry may be scanned.
            Return Me.BaseValues.Any(Function(x) x.ContainsReference(reference))
        End Function

#End Region

    End Class

#End Region

End Namespace
