' Wraps a cost schedule row whose four properties are plain text columns, read and written through
' the inherited string helpers. The two date-like fields are held as strings, so no parsing or
' format check happens here.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCostSchedule

        Inherits IfcControl

#Region "constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Binds the new wrapper to the model table keyed "IfcCostSchedule" after the base
        ''' constructor has run with True.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables("IfcCostSchedule")
            SetTable(table, False)
        End Sub

#End Region

#Region "properties"

        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set
                SetStringValueIfChanged("PredefinedType", Value)
            End Set
        End Property

        Public Property Status As String
            Get
                Return GetStringValue("Status")
            End Get
            Set
                SetStringValueIfChanged("Status", Value)
            End Set
        End Property

        ''' <summary>
        ''' SubmittedOn and UpdateDate pass text through unchanged, so callers decide the format.
        ''' </summary>
        Public Property SubmittedOn As String
            Get
                Return GetStringValue("SubmittedOn")
            End Get
            Set
                SetStringValueIfChanged("SubmittedOn", Value)
            End Set
        End Property

        Public Property UpdateDate As String
            Get
                Return GetStringValue("UpdateDate")
            End Get
            Set
                SetStringValueIfChanged("UpdateDate", Value)
            End Set
        End Property

#End Region

    End Class
End Namespace
