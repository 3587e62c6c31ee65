' Sets the contract for query items: each writes itself as a stream subsection, decides its own
' equality and can clone itself. Equals forwards straight to EqualsInternal, so each subclass
' alone defines what equal means. RowQueryItem only marks the row-item branch.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query

    Public MustInherit Class QueryItemBase
        Implements IEquatable(Of QueryItemBase)

        Friend MustOverride Sub AppendToStreamAsSubSection(section As StreamSectionWriter)

        Protected Sub New()

        End Sub

        Friend MustOverride Function EqualsInternal(other As QueryItemBase) As Boolean

        Public Overloads Function Equals(other As QueryItemBase) As Boolean Implements IEquatable(Of QueryItemBase).Equals
            Return EqualsInternal(other)
        End Function

        Public MustOverride Function Clone() As QueryItemBase

    End Class

    Public MustInherit Class RowQueryItem
        Inherits QueryItemBase

        Protected Sub New()

        End Sub

    End Class
End Namespace
