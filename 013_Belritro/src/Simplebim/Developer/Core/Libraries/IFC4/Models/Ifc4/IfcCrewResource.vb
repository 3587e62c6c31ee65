' Wraps a crew resource row with one text predefined type column. The model constructor binds a
' new wrapper to the "IfcCrewResource" table once the base constructor has run.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCrewResource

        Inherits IfcConstructionResource

#Region "constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables("IfcCrewResource")
            SetTable(table, False)
        End Sub

#End Region

#Region "properties"

        ''' <summary>
        ''' No validation happens here, and the text is handed to the inherited string helpers as
        ''' given.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property

#End Region

    End Class
End Namespace
