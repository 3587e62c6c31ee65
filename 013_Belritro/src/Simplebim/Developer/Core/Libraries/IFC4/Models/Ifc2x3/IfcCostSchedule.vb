' Wraps a row of the IfcCostSchedule table. Status, ID and PredefinedType read and write string
' columns by name. SubmittedBy, PreparedBy, SubmittedOn and UpdateDate hold single row references,
' which the getters turn into wrapper objects through Factory.GetWrapper. TargetUsers holds a list
' of references that is rebuilt into a fresh wrapper list on each read and replaced whole on each
' write.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCostSchedule
    Inherits IfcControl

    Public Sub New(ByVal row As Row)
        MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(dummy:=True)

        Dim table As Table = model.Tables("IfcCostSchedule")
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' The getter returns whatever wrapper the factory makes for the referenced row, typed only as
    ''' Ifc2x3Base. The setter reads value.Row, so value must not be Nothing.
    ''' </summary>
    Public Property SubmittedBy As Ifc2x3Base
        Get
            Return Me.Factory.GetWrapper(Me.GetReferencedRow("SubmittedBy"))
        End Get
        Set(value As Ifc2x3Base)
            SetReferencedRow("SubmittedBy", value.Row)
        End Set
    End Property

    Public Property PreparedBy As Ifc2x3Base
        Get
            Return Me.Factory.GetWrapper(Me.GetReferencedRow("PreparedBy"))
        End Get
        Set(value As Ifc2x3Base)
            SetReferencedRow("PreparedBy", value.Row)
        End Set
    End Property

    Public Property SubmittedOn As Ifc2x3Base
        Get
            Return Me.Factory.GetWrapper(Me.GetReferencedRow("SubmittedOn"))
        End Get
        Set(value As Ifc2x3Base)
            SetReferencedRow("SubmittedOn", value.Row)
        End Set
    End Property

    Public Property Status As String
        Get
            Return GetStringValue("Status")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Status", value)
        End Set
    End Property

    Public Property TargetUsers As List(Of Ifc2x3Base)
        Get
            ' Each read builds a new list, so adding to or removing from the returned list leaves
            ' the model unchanged. Assign a list back to write.
            Dim retVal As New List(Of Ifc2x3Base)

            Dim rowList As List(Of Row) = Me.GetReferencedRowList("TargetUsers")
            Dim wrapper As Ifc2x3Base
            ' A missing or empty reference list yields an empty list, never Nothing.
            If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                For Each row As Row In rowList
                    wrapper = Me.Factory.GetWrapper(row)
                    ' Rows for which the factory returns Nothing are dropped, so the result can be
                    ' shorter than the stored list.
                    If wrapper IsNot Nothing AndAlso TypeOf wrapper Is Ifc2x3Base Then
                        retVal.Add(wrapper)
                    End If
                Next
            End If

            Return retVal
        End Get
        Set(value As List(Of Ifc2x3Base))
            ' Rows are collected in the order of the given list. Both the list and each element
            ' are dereferenced, so neither may be Nothing.
            Dim rowList As New List(Of Row)
            For Each wrapper As Ifc2x3Base In value
                rowList.Add(wrapper.Row)
            Next
            Me.SetReferencedRowList("TargetUsers", rowList)
        End Set
    End Property

    Public Property UpdateDate As Ifc2x3Base
        Get
            Return Me.Factory.GetWrapper(Me.GetReferencedRow("UpdateDate"))
        End Get
        Set(value As Ifc2x3Base)
            SetReferencedRow("UpdateDate", value.Row)
        End Set
    End Property

    Public Property ID As String
        Get
            Return GetStringValue("ID")
        End Get
        Set(value As String)
            SetStringValueIfChanged("ID", value)
        End Set
    End Property

    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

End Class
End Namespace
