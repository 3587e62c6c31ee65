' Recognizes one family of legacy semantic identities and finds it on tables and columns. A
' semantic identity qualifies when its source's key and its own key both appear in the shared
' Identities key collections. The other methods walk an item's identity list, skip entries that
' are not semantic identities and apply that test.
Imports Belritro.simplebim.Developer.Core.Application.Extensions
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Partial Public Class LegacyIdentities

#Region " Private Members "
#End Region '"Private Members"

#Region " Properties "
#End Region 'Properties

#Region " Methods "

#Region " Object Methods "
#End Region 'Object Methods

	Public Shared Function IsMvdGenericLegacyIdentity(ByVal item As SemanticIdentity) As Boolean
		' Both keys must match, and the item and its Source must not be Nothing because both are
		' dereferenced.
		Return Identities.SourceKeys.Contains(item.Source.SourceKey) AndAlso Identities.Keys.Contains(item.SourceKey)
	End Function

	Public Shared Function HasMvdGenericLegacyIdentity(ByVal item As ColumnBase) As Boolean
		For Each id As IdentityBase In item.Identities
			' The TypeOf check comes before DirectCast so that other identity kinds are skipped
			' instead of raising InvalidCastException.
			If TypeOf id Is SemanticIdentity AndAlso IsMvdGenericLegacyIdentity(DirectCast(id, SemanticIdentity)) Then Return True
		Next
		Return False
	End Function

	Public Shared Function GetMvdGenericLegacyIdentity(ByVal item As Table) As SemanticIdentity
		For Each id As IdentityBase In item.Identities
			' The first match in list order is returned, so a later duplicate is never reached.
			If TypeOf id Is SemanticIdentity AndAlso IsMvdGenericLegacyIdentity(DirectCast(id, SemanticIdentity)) Then Return DirectCast(id, SemanticIdentity)
		Next
		Return Nothing
	End Function

	Public Shared Function GetMvdGenericLegacyIdentity(ByVal item As ColumnBase) As SemanticIdentity
		For Each id As IdentityBase In item.Identities
			If TypeOf id Is SemanticIdentity AndAlso IsMvdGenericLegacyIdentity(DirectCast(id, SemanticIdentity)) Then Return DirectCast(id, SemanticIdentity)
		Next
		' Nothing means no identity matched, including when the list is empty.
		Return Nothing
	End Function

#End Region 'Methods

End Class
