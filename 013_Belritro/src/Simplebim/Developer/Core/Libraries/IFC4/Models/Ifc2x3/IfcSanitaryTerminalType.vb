' Wraps an IfcSanitaryTerminalType row and adds PredefinedType as a string to what
' IfcFlowTerminalType provides. The model constructor binds a new instance to the
' IfcSanitaryTerminalType table.
Imports Belritro.Simplebim.Developer.Core.DataCube.TypeEx
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSanitaryTerminalType
        Inherits IfcFlowTerminalType


#Region "Constructors"


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Symbol2x3.IfcSanitaryTerminalType)
            SetTable(table, False)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The value is read and written as plain text in the
        ''' ifcSanitaryTerminalType_PredefinedType column, with no conversion to an enumeration
        ''' here.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(Symbol2x3.ifcSanitaryTerminalType_PredefinedType)
            End Get

            Set(value As String)
                SetStringValueIfChanged(Symbol2x3.ifcSanitaryTerminalType_PredefinedType, value)
            End Set
        End Property

#End Region


    End Class

End Namespace
