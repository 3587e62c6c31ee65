' Wraps a project order row whose ID, PredefinedType and Status are read and written as strings by
' column name. The model constructor binds a new instance to the IfcProjectOrder table after the
' IfcControl flag constructor runs.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcProjectOrder : Inherits IfcControl

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcProjectOrder"), False)
        End Sub


        'Attributes:
        '---------------------
        Public Property ID As String
            Get
                Return GetStringValue("ID")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ID", value)
            End Set
        End Property


        ''' <summary>
        ''' PredefinedType is kept as free text in this wrapper, not as an enumeration, so any
        ''' string passes through to the column.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property


        Public Property Status As String
            Get
                Return GetStringValue("Status")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Status", value)
            End Set
        End Property

    End Class

End Namespace
