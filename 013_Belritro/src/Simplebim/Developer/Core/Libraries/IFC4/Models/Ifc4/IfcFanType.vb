' Wraps a fan type row whose only attribute is a predefined type string. The instance either
' adopts a given row, or it calls the base constructor with True and then attaches to the fan type
' table of the supplied model. The property passes its column key to the inherited string
' accessors.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcFanType
        Inherits IfcFlowMovingDeviceType

#Region " Constructors "
        Public Sub New(row As Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' The fan type key here differs from the fan key, so a type wrapper and an occurrence
            ' wrapper never share a table.
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFanType)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes

        Property PredefinedType() As String
            Get
                Return GetStringValue(DcConstants.IfcFanType_PredefinedType)
            End Get
            Set(value As String)
                ' The IfChanged setter receives the new string and the fan type column key. No
                ' validation of the text happens in this class.
                SetStringValueIfChanged(DcConstants.IfcFanType_PredefinedType, value)
            End Set
        End Property

#End Region '' End of Objects Attributes

    End Class

End Namespace
