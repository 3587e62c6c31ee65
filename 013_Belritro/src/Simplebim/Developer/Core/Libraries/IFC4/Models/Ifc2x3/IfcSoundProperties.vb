' Presents a sound property set row as typed properties. Scalar values are read and written
' through base-class helpers keyed by column name, while the SoundValues column holds row
' references that Factory turns into IfcSoundValue wrappers. An instance either wraps a row handed
' in by Factory or, through the model constructor, is bound to the model's IfcSoundProperties
' table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports DM = Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcSoundProperties
        Inherits IfcPropertySetDefinition


#Region "Entity Property"

        Public Property IsAttenuating As Boolean?
            Get
                Return GetBooleanValue("IsAttenuating")
            End Get
            Set(value As Boolean?)
                SetBooleanValueIfChanged("IsAttenuating", value)
            End Set
        End Property

        Public Property SoundScale As String
            Get
                Return GetStringValue("SoundScale")
            End Get
            Set(value As String)
                SetStringValueIfChanged("SoundScale", value)
            End Set
        End Property


        ''' <summary>
        ''' Each get builds a new list, so adding to or removing from the returned list changes
        ''' nothing stored; assign a list back to change the references. Rows whose wrapper is
        ''' Nothing or not an IfcSoundValue are skipped, so three referenced rows, one of which
        ''' wraps another type, yield two items.
        ''' </summary>
        Public Property SoundValues As List(Of IfcSoundValue)
            Get
                Dim rv = New List(Of IfcSoundValue)
                Dim tmpReferencedRowList = GetReferencedRowList("SoundValues")
                If tmpReferencedRowList IsNot Nothing AndAlso tmpReferencedRowList.Count > 0 Then
                    For Each tmpWrapper As Ifc2x3Base In tmpReferencedRowList.Select(Function(x) Factory.GetWrapper(x))
                        If tmpWrapper IsNot Nothing AndAlso TypeOf tmpWrapper Is IfcSoundValue Then
                            rv.Add(DirectCast(tmpWrapper, IfcSoundValue))
                        End If
                    Next
                End If
                Return rv
            End Get
            Set(value As List(Of IfcSoundValue))
                ' Collects each wrapper's Row in list order and replaces the whole reference list
                ' in one call; value must not be Nothing, because For Each over Nothing throws.
                Dim tmpReferencedDmRowList As New List(Of Row)()
                For Each wrapper In value
                    tmpReferencedDmRowList.Add(wrapper.Row)
                Next
                SetReferencedRowList("SoundValues", tmpReferencedDmRowList)
            End Set
        End Property

#End Region


        ''' <summary>
        ''' This constructor is used by Factory method only
        ''' </summary>
        ''' <param name="row"></param>
        Public Sub New(row As DM.Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' This constructor is used to create an instance from the scratch
        ''' </summary>
        ''' <param name="model"></param>
        Public Sub New(model As DM.Model)
            MyBase.New(True)
            Dim table = model.Tables.Item("IfcSoundProperties")
            SetTable(table, False)
        End Sub
    End Class
End Namespace
