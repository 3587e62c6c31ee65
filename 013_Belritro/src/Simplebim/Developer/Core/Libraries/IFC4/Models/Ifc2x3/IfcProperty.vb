' Abstract base for property wrappers that exposes a Name and a Description stored as string
' fields of an underlying data row. Subclasses either wrap an existing row or take the Boolean
' constructor path and attach a table afterwards.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public MustInherit Class IfcProperty
        Inherits Ifc2x3Base

#Region "INPUT-FIELD PROPERTIES"

        Public Property Name As String
            Get
                Return Me.GetStringValue(TypeFieldNames.Name)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.Name, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return Me.GetStringValue(TypeFieldNames.Description)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(TypeFieldNames.Description, value)
            End Set
        End Property

#End Region

#Region "INVERSE PROPERTIES"

#End Region

#Region "CONSTRUCTORS"

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' The Boolean argument is ignored. It only gives this row-less base call a signature
        ''' distinct from the Row overload.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub

#End Region

    End Class
End Namespace
