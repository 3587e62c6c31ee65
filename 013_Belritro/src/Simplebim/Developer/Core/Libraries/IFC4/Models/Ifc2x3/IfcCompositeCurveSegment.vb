' Wraps a row as one segment of a composite curve. Transition is text in attribute 30, the
' nullable SameSense flag is in 31, and ParentCurve is an IfcCurve held as a referenced row at 32.
' Scalar properties go straight through the base's typed getters and setters, while ParentCurve is
' resolved through Factory on each read. The model constructor attaches a new wrapper to table 34.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCompositeCurveSegment
Inherits IfcGeometricRepresentationItem

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IfcCompositeCurveSegment    : SUBTYPE OF (IfcGeometricRepresentationItem);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# Transition                  : IfcTransitionCode
    '# SameSense                   : BOOLEAN
    '# ParentCurve                 : IfcCurve;
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(34)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

#Region "IfcAttribute"
    Public Property Transition As String
        Get
            Return GetStringValue(30)
        End Get
        Set(value As String)
            SetStringValueIfChanged(30, value)
        End Set
    End Property

    ''' <summary>
    ''' Being Boolean?, the value can be Nothing as well as True or False, so callers should check
    ''' HasValue before using it.
    ''' </summary>
    Public Property SameSense As Boolean?
        Get
            Return GetBooleanValue(31)
        End Get
        Set(value As Boolean?)
            SetBooleanValueIfChanged(31, value)
        End Set
    End Property
#End Region

#Region "IfcSubtype"
    Public Property ParentCurve As IfcCurve
        Get
            Dim obj As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(32))
            ' Gives Nothing instead of throwing when the referenced row has no wrapper or wraps
            ' something other than an IfcCurve.
            If obj IsNot Nothing AndAlso TypeOf obj Is IfcCurve Then Return DirectCast(obj, IfcCurve)
            Return Nothing
        End Get
        Set(value As IfcCurve)
            ' value.Row is read directly, so value must not be Nothing.
            SetReferencedRow(32, value.Row)
        End Set
    End Property
#End Region

#End Region
End Class
End Namespace
