' Wraps an IfcObjective constraint row, either an existing Row or a new instance bound to the
' model's table 468114. Three qualifiers are stored as strings. BenchmarkValues is a list of
' referenced rows that is converted to and from IfcConstraint wrappers as a whole on each get and
' set.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcObjective : Inherits IfcConstraint

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(468114)
      Me.SetTable(table, False)
    End Sub

    ''' <summary>
    ''' The getter builds a fresh list on every call, so adding to or removing from the returned
    ''' list changes nothing stored. To persist changes, assign the edited list back through the
    ''' setter.
    ''' </summary>
    Public Property BenchmarkValues As List(Of IfcConstraint)
      Get
        Dim list = New List(Of IfcConstraint)
        Dim rows = GetReferencedRowList(6476)
        If (rows IsNot Nothing AndAlso rows.Count > 0) Then
          For Each row As Row In rows
            ' Rows whose wrapper is missing or is not an IfcConstraint are skipped. For example,
            ' three stored rows where one wraps another type yield a list of two.
            Dim wrapper = Factory.GetWrapper(row)
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcConstraint Then
              list.Add(CType(wrapper, IfcConstraint))
            End If
          Next
        End If
        Return list
      End Get

      Set
        ' Replaces the whole reference list, keeping the order of the input. An empty list stores
        ' no references. The value itself must not be Nothing, because the loop walks it.
        Dim list = New List(Of Row)
        For Each instance As IfcConstraint In Value
          list.Add(instance.Row)
        Next
        SetReferencedRowList(6476, list)
      End Set
    End Property

    Public Property LogicalAggregator As String
      Get
        Return GetStringValue(50668)
      End Get
      Set
        SetStringValueIfChanged(50668, Value)
      End Set
    End Property

    Public Property ObjectiveQualifier As String
      Get
        Return GetStringValue(60556)
      End Get
      Set
        SetStringValueIfChanged(60556, Value)
      End Set
    End Property

    Public Property UserDefinedQualifier As String
      Get
        Return GetStringValue(128754)
      End Get
      Set
        SetStringValueIfChanged(128754, Value)
      End Set
    End Property

  End Class

End Namespace
