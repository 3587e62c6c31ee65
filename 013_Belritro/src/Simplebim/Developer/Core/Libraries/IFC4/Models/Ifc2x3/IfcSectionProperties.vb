' Wraps an IfcSectionProperties row: a section type string, plus references to a start profile and
' an end profile. Each profile reference is resolved through Factory.GetWrapper on read and stored
' as the wrapper's row on write.
Imports Belritro.Simplebim.Developer.Core.DataCube.TypeEx
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSectionProperties
        Inherits Ifc2x3Base

#Region "Constructors"


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' There is no explicit base call, so Ifc2x3Base's parameterless constructor runs
        ''' implicitly before the table lookup. This differs from sibling classes, which call
        ''' MyBase.New(True).
        ''' </summary>
        Public Sub New(model As Model)
            Dim table As Table = model.Tables(Symbol2x3.IfcSectionProperties)
            SetTable(table, False)
        End Sub

#End Region

#Region "Properties"

        Public Property SectionType As String
            Get
                Return GetStringValue(Symbol2x3.ifcSectionProperties_SectionType)
            End Get
            Set(value As String)
                SetStringValueIfChanged(Symbol2x3.ifcSectionProperties_SectionType, value)
            End Set
        End Property

        Public Property StartProfile As IfcProfileDef
            Get
                ' TryCast returns Nothing if the referenced row's wrapper is not an IfcProfileDef.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(Symbol2x3.ifcSectionProperties_StartProfile)), IfcProfileDef)
            End Get
            Set(value As IfcProfileDef)
                ' Only value.Row is stored, so passing Nothing throws a NullReferenceException.
                SetReferencedRow(Symbol2x3.ifcSectionProperties_StartProfile, value.Row)
            End Set
        End Property

        Public Property EndProfile As IfcProfileDef
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow(Symbol2x3.ifcSectionProperties_EndProfile)), IfcProfileDef)
            End Get
            Set(value As IfcProfileDef)
                SetReferencedRow(Symbol2x3.ifcSectionProperties_EndProfile, value.Row)
            End Set
        End Property


#End Region

    End Class

End Namespace
