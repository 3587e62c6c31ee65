' Wraps two window type records, IfcWindowStyle and IfcWindowType, as typed views over model rows.
' Each class has one constructor that adopts an existing Row and another that binds a new instance
' to the model table named after the class. Each property maps to one column of the same name and
' converts only between that column and a nullable .NET type, String or Boolean?, through the
' inherited get and set helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcWindowStyle : Inherits IfcTypeProduct
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Looked up by the literal key "IfcWindowStyle", which must match the table name in
            ' model.Tables.
            Me.SetTable(model.Tables("IfcWindowStyle"), False)
        End Sub
        Public Property ConstructionType As String
            Get
                Return GetStringValue("ConstructionType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("ConstructionType", value)
            End Set
        End Property
        Public Property OperationType As String
            Get
                Return GetStringValue("OperationType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("OperationType", value)
            End Set
        End Property
        ''' <summary>
        ''' Nullable, so callers can pass Nothing to the setter as well as True or False.
        ''' </summary>
        Public Property ParameterTakesPrecedence As Boolean?
            Get
                Return GetBooleanValue("ParameterTakesPrecedence")
            End Get
            Set(ByVal value As Boolean?)
                SetBooleanValueIfChanged("ParameterTakesPrecedence", value)
            End Set
        End Property
        Public Property Sizeable As Boolean?
            Get
                Return GetBooleanValue("Sizeable")
            End Get
            Set(ByVal value As Boolean?)
                SetBooleanValueIfChanged("Sizeable", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Derives from IfcBuildingElementType rather than IfcTypeProduct as IfcWindowStyle does, so it
    ''' picks up whatever members that base adds.
    ''' </summary>
    Public Class IfcWindowType : Inherits IfcBuildingElementType
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Bound by the literal key "IfcWindowType"; the two classes here each name their own
            ' table.
            Me.SetTable(model.Tables("IfcWindowType"), False)
        End Sub
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
        Public Property PartitioningType As String
            Get
                Return GetStringValue("PartitioningType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PartitioningType", value)
            End Set
        End Property
        Public Property ParameterTakesPrecedence As Boolean?
            Get
                Return GetBooleanValue("ParameterTakesPrecedence")
            End Get
            Set(ByVal value As Boolean?)
                SetBooleanValueIfChanged("ParameterTakesPrecedence", value)
            End Set
        End Property
        ''' <summary>
        ''' Held in its own string column, separate from PartitioningType; setting one does not
        ''' touch the other.
        ''' </summary>
        Public Property UserDefinedPartitioningType As String
            Get
                Return GetStringValue("UserDefinedPartitioningType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("UserDefinedPartitioningType", value)
            End Set
        End Property
    End Class
End Namespace
