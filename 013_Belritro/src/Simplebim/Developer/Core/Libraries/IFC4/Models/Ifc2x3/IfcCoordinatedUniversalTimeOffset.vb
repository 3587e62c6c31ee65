' Wraps a row of the IfcCoordinatedUniversalTimeOffset table. HourOffset and MinuteOffset are
' nullable integers and Sense is a string, each read and written by its column name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCoordinatedUniversalTimeOffset
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As Row)
        MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As Model)
        ' Unlike the other wrappers here, this calls the parameterless base constructor rather
        ' than the dummy overload, then binds to the table by name.
        MyBase.New()

        Dim table As Table = model.Tables("IfcCoordinatedUniversalTimeOffset")
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' The value is Nullable, so a caller must check HasValue before using the hour.
    ''' </summary>
    Public Property HourOffset As Nullable(Of Integer)
        Get
            Return GetIntegerValue("HourOffset")
        End Get
        Set(value As Nullable(Of Integer))
            SetIntegerValueIfChanged("HourOffset", value)
        End Set
    End Property

    Public Property MinuteOffset As Nullable(Of Integer)
        Get
            Return GetIntegerValue("MinuteOffset")
        End Get
        Set(value As Nullable(Of Integer))
            SetIntegerValueIfChanged("MinuteOffset", value)
        End Set
    End Property

    Public Property Sense As String
        Get
            Return GetStringValue("Sense")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Sense", value)
        End Set
    End Property

End Class
End Namespace
