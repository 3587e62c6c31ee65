' Wraps a fan row and exposes its predefined type as a string column. The row constructor adopts
' an existing row. The model constructor first builds the base with True and then binds the
' instance to the model's fan table through SetTable.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcFan
        Inherits IfcFlowMovingDevice

#Region " Constructors "
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' The DcConstants key chooses the fan table, which keeps new instances of this class
            ' apart from other wrappers built the same way.
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFan)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes


        ''' <summary>
        ''' The value is read and written as plain text, with no check here against any set of
        ''' allowed values.
        ''' </summary>
        Property PredefinedType() As String
            Get
                Return GetStringValue(DcConstants.IfcFan_PredefinedType)
            End Get
            Set(value As String)
                SetStringValueIfChanged(DcConstants.IfcFan_PredefinedType, value)
            End Set
        End Property

#End Region '' End of Objects Attributes
    End Class
End Namespace
