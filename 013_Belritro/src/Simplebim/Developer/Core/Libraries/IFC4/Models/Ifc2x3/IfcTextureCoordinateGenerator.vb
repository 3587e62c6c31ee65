' Wraps a texture coordinate generator row and exposes its Mode attribute as a string, read and
' written by attribute index through the base accessors.
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcTextureCoordinateGenerator
    ''' </summary>
    Public Class IfcTextureCoordinateGenerator
        Inherits IfcTextureCoordinate

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for a standalone object 
        ''' not bound to a Model.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' Passing True selects the Boolean constructor of IfcTextureCoordinate, which calls
            ' its base parameterless constructor. The Row overload is not used because no row
            ' exists yet, and the table is assigned afterwards by SetTable.
            MyBase.New(True)
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(ObjectType.IfcTextureCoordinateGenerator))
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' IfcTextureCoordinateGenerator.Mode
        ''' </summary>
        Public Property Mode As String
            Get
                Return GetStringValue(CInt(IfcTextureCoordinateGeneratorAttribute.Mode))
            End Get
            Set(value As String)
                ' Mode is stored under the integer of IfcTextureCoordinateGeneratorAttribute.Mode,
                ' the same slot the getter reads.
                SetStringValueIfChanged(CInt(IfcTextureCoordinateGeneratorAttribute.Mode), value)
            End Set
        End Property


    End Class


End Namespace
