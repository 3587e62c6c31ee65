' Represents a building system row with two string columns: the predefined type under
' ATTR.D14_SystemType and the long name under ATTR.D9_LongName.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcBuildingSystem
        Inherits IfcSystem

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCBUILDINGSYSTEM)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The property name and the attribute key differ. The value lives in the column keyed
        ''' D14_SystemType, so renaming either side must keep that mapping.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(ATTR.D14_SystemType)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(ATTR.D14_SystemType, value)
            End Set
        End Property

        ''' <summary>
        ''' Uses the same base helpers as PredefinedType, with a different attribute key.
        ''' </summary>
        Public Property LongName As String
            Get
                Return GetStringValue(ATTR.D9_LongName)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(ATTR.D9_LongName, value)
            End Set
        End Property

    End Class
End Namespace
