' Wraps a data-model row as a classification notation facet holding one text value, NotationValue,
' which is read and written as a string at attribute 14. The model constructor starts an empty
' wrapper and attaches it to the model's table 12 before any value is set.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcClassificationNotationFacet
Inherits Ifc2x3Base

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCLASSIFICATIONNOTATIONFACET
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# NotationValue: IfcLabel
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New()
        Dim table = model.Tables(12)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"
#Region "IfcAttribute"
    Public Property NotationValue As String
        Get
            Return GetStringValue(14)
        End Get
        Set(value As String)
            SetStringValueIfChanged(14, value)
        End Set
    End Property
#End Region
#End Region
End Class
End Namespace
