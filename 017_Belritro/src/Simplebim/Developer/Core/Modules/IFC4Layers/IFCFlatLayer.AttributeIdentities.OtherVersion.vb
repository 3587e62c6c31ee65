' Adds flat attribute identities to the non-reference columns of every table classified under
' _classification. A column must itself carry that classification to be considered. FlatAspect is
' then applied only to the columns where the identities were added.
Imports System.Collections.Generic
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.Modules
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Factories
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Units

' x

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Partial Public NotInheritable Class IFCFlatLayer


	' *****************************************************************************************
	'
	' * Function:	void AddAtributIdentities( _flatModel As Model)
	'
	'	Purpose: aktualizuje identity pro atributy (hlavne atributni referencni sloupce)
	'
	' ******************************************************************************************
	Private Sub AddAtributIdentities(_flatModel As Model)
		For Each t In _flatModel.Tables
			If t.Classifications.Contains(_classification) Then
				For Each c In t.Columns
					If c.Classifications.Contains(_classification) Then
						' Continue For here skips to the next column, so reference columns never
						' get flat attribute identities or the flat aspect.
						If c.IsReferenceColumn Then
							Continue For
						End If
						' FlatAspect runs only when TryAddFlatAttributeIdentities reports success
						' for this column.
						If Libraries.IFC4.Identities.TryAddFlatAttributeIdentities(c) Then
							FlatAspect(c)
						End If
					End If
				Next
			End If
		Next

	End Sub

End Class
End Namespace
