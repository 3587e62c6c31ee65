' Wraps a fastener row that carries a predefined type string. The row constructor reuses an
' existing row. The model constructor builds the base with True and then binds to the fastener
' table looked up in the model. Reads and writes of the attribute go through inherited string
' accessors keyed by a DcConstants column.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcFastener
        Inherits IfcElementComponent

#Region " Constructors "
        Public Sub New(row As Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' The lookup uses this class's fastener key. Creating a new fastener therefore needs a
            ' model whose Tables contains that key.
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFastener)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes



        Property PredefinedType() As String
            Get
                ' Returns the column text as stored; nothing in this class restricts it to
                ' particular values.
                Return GetStringValue(DcConstants.IfcFastener_PredefinedType)
            End Get
            Set(value As String)
                SetStringValueIfChanged(DcConstants.IfcFastener_PredefinedType, value)
            End Set
        End Property

#End Region '' End of Objects Attributes

    End Class
End Namespace
