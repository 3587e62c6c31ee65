' Wraps a filter type row with a predefined type string attribute. An instance either adopts an
' existing row, or it is created on the base with True and then attached to the model's filter
' type table. The property passes its column key to the inherited string accessors, just as the
' occurrence class IfcFilter does.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Logging
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC
Imports Belritro.Simplebim.Developer.Core.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcFilterType
        Inherits IfcFlowTreatmentDeviceType

#Region " Constructors "
        Public Sub New(row As Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' The filter type key is separate from the filter key, so type and occurrence wrappers
            ' bind to different tables.
            Dim sourceTable As Table = model.Tables(DcConstants.IfcFilterType)
            SetTable(sourceTable, False)
        End Sub
#End Region

#Region " Attributes " ' Begin of Objects Attributes


        Property PredefinedType() As String
            Get
                Return GetStringValue(DcConstants.IfcFilterType_PredefinedType)
            End Get
            Set(value As String)
                ' The string is written with the filter type column key through the IfChanged
                ' setter, without validation here.
                SetStringValueIfChanged(DcConstants.IfcFilterType_PredefinedType, value)
            End Set
        End Property

#End Region '' End of Objects Attributes

    End Class

End Namespace
