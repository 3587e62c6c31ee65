' Wraps a bound data-model row, or a new one in a model's table, and exposes its TextAlign,
' TextDecoration and TextTransform attributes as string properties. Each property reads and writes
' one attribute slot through the base-class accessors. The slot index is the integer value of its
' IfcTextStyleTextModelAttribute member, so the wrapper keeps no state beyond what Ifc2x3Base
' holds.
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTextStyleTextModel
    ''' </summary>
    Public Class IfcTextStyleTextModel
        Inherits Ifc2x3Base

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for a standalone object 
        ''' not bound to a Model.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' No MyBase call is written, so the base parameterless constructor runs first. The
            ' table is then picked by using the integer value of ObjectType.IfcTextStyleTextModel
            ' as an index into model.Tables.
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(ObjectType.IfcTextStyleTextModel))
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' IfcTextStyleTextModel.TextAlign
        ''' </summary>
        Public Property TextAlign As String
            Get
                ' All three properties follow this pattern. The getter and setter must name the
                ' same attribute member, or a value that is written would be read back from a
                ' different slot.
                Return GetStringValue(CInt(IfcTextStyleTextModelAttribute.TextAlign))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTextStyleTextModelAttribute.TextAlign), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTextStyleTextModel.TextDecoration
        ''' </summary>
        Public Property TextDecoration As String
            Get
                Return GetStringValue(CInt(IfcTextStyleTextModelAttribute.TextDecoration))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTextStyleTextModelAttribute.TextDecoration), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcTextStyleTextModel.TextTransform
        ''' </summary>
        Public Property TextTransform As String
            Get
                Return GetStringValue(CInt(IfcTextStyleTextModelAttribute.TextTransform))
            End Get
            Set(value As String)
                SetStringValueIfChanged(CInt(IfcTextStyleTextModelAttribute.TextTransform), value)
            End Set
        End Property


    End Class


End Namespace
