Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Partial Public NotInheritable Class Model
  Implements IDisposable, ReferenceGeometry.IWithAppearance3D, ReferenceGeometry.IWithAppearance2D, IComparable(Of Model)

  ''' <summary>
  ''' Writes depth-first, with each group before its subgroups, so a parent always precedes its
  ''' children in the stream.
  ''' </summary>
  Private Sub WriteRowGroup_(ByVal a_RowGroup_ As RowGroupBase, ByVal b_Writer_ As StreamSectionWriter)
    a_RowGroup_.WriteToStream(b_Writer_)
    For Each item As RowGroupBase In a_RowGroup_.Groups
      Me.WriteRowGroup_(item, b_Writer_)
    Next
  End Sub

  ''' <summary>
  ''' Reads the group categories and the groups of the model from the stream.
  ''' </summary>
  ''' <param name="a_Reader_">The reader.</param>
  ''' <param name="b_Merge_">
  ''' if set to <c>true</c> then the read model
  ''' is not replacing any existing model,
  ''' if <c>false</c> then any existing model will be replaced by the model
  ''' from the stream.
  ''' </param>
  ''' <remarks>
  ''' Level: Cube
  ''' </remarks>
  Friend Sub ReadRowGroupsFromStream(ByVal a_Reader_ As StreamSectionReader, ByVal b_Merge_ As Boolean)

    Dim w_Section_ As Cube.SectionType
    Dim w_ParentIndices_ As Dictionary(Of RowGroupBase, Int32) = Nothing

    'these variables hold the current element index and the elementcount
    Dim w_CurrentElementIndex_, w_ElementCount_ As Int32

    '-----------------------
    '--- READ MODEL GroupCategories  ------
    '-----------------------
    w_Section_ = CType(a_Reader_.ReadByte(), Cube.SectionType)
    ' The section byte must match before a count is read. If it does not match, nothing more of
    ' this section is consumed.
    If w_Section_ = Cube.SectionType.GroupCategories Then
      a_Reader_.LogSection(Cube.SectionType.GroupCategories.ToString())

      'reading the number of group categories
      w_ElementCount_ = a_Reader_.ReadInt32()
      For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
        Me.GroupCategories.ReadFromStream(a_Reader_, b_Merge_)
      Next w_CurrentElementIndex_
    Else
      a_Reader_.ReportUnsupportedVersion(String.Format("", w_Section_.ToString()))
    End If

    '-----------------------
    '--- READ MODEL GROUPS  ------
    '-----------------------
    w_Section_ = CType(a_Reader_.ReadByte(), Cube.SectionType)
    If w_Section_ = Cube.SectionType.Groups Then
      a_Reader_.LogSection(Cube.SectionType.Groups.ToString())
      w_ParentIndices_ = New Dictionary(Of RowGroupBase, Int32)

      'reading the number of groups
      w_ElementCount_ = a_Reader_.ReadInt32()
      For w_CurrentElementIndex_ = 1 To w_ElementCount_ Step +1
        Me.Groups.ReadFromStream(a_Reader_, b_Merge_, w_ParentIndices_)
      Next w_CurrentElementIndex_

      ' Parents are linked only after every group has been read, so a parent stored after its
      ' child in the stream can still be found. A parent index that does not resolve to a group
      ' leaves the child without a parent.
      For Each w_Pair_ As KeyValuePair(Of RowGroupBase, Int32) In w_ParentIndices_
        Dim w_ParentIndex_ As Int32 = Me.Cube.ResolveGroupIndex(w_Pair_.Value)
        Dim w_ParentGroup_ As RowGroupBase = Me.Groups(New Identification.GroupKey(w_ParentIndex_))
        If w_ParentGroup_ IsNot Nothing Then
          w_Pair_.Key.SetParentGroup(w_ParentGroup_)
        End If
      Next
    Else
      a_Reader_.ReportUnsupportedVersion(String.Format("", w_Section_.ToString()))
    End If
  End Sub

  ''' <summary>
  ''' A missing unit is still written as a string, so the reader always finds the field.
  ''' </summary>
  Private Sub WriteModelUnit_(ByVal a_ModelUnit_ As Belritro.Simplebim.Developer.Core.Units.UnitDefinitionBase, ByVal b_Writer_ As StreamSectionWriter)
    Select Case True
      Case a_ModelUnit_ Is Nothing
        b_Writer_.WriteString(String.Empty)
      Case TypeOf a_ModelUnit_ Is Belritro.Simplebim.Developer.Core.Units.MonetaryUnit
        b_Writer_.WriteString("" & a_ModelUnit_.Key)
      Case Else
        b_Writer_.WriteString(a_ModelUnit_.Key)
    End Select
  End Sub

End Class

End Namespace
