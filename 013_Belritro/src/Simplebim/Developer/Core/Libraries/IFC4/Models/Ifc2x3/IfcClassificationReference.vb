' Wraps a row as a classification reference, adding one link to the inherited external-reference
' attributes. That link, ReferencedSource, points to an IfcClassification held as a referenced row
' at attribute 180. The model constructor goes through the base's Boolean constructor and then
' attaches the wrapper to table 41.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcClassificationReference
Inherits IfcExternalReference

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCLASSIFICATIONREFERENCE: SUBTYPE OF (IFCEXTERNALREFERENCE);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# ReferencedSource      : optional IfcClassification
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(41)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

#Region "IfcSubtype"

    Public Property ReferencedSource As IfcClassification
        Get
            ' Returns Nothing, rather than failing a cast, when the referenced row yields no
            ' wrapper or yields one of another type.
            Dim obj As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow(180))
            If obj IsNot Nothing AndAlso TypeOf obj Is IfcClassification Then Return DirectCast(obj, IfcClassification)
            Return Nothing
        End Get
        Set(value As IfcClassification)
            ' value.Row is read directly, so value must not be Nothing.
            SetReferencedRow(180, value.Row)
        End Set
    End Property

#End Region

#End Region
End Class
End Namespace
