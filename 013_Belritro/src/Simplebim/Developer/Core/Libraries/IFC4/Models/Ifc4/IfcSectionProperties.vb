Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>IfcSectionProperties specifies the cross-sectional properties for defining tapered cross-sections. The cross-sectional properties of the start section and end section has to be specified.</summary>
Public Class IfcSectionProperties
    Inherits IfcPreDefinedProperties

    ''' <summary>Instantiate IfcSectionProperties wrapper using data from a Row, usually supplied by a instance IfcSectionProperties component</summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>Instantiate IfcSectionProperties wrapper using default values, used to create new instance of component IfcSectionProperties</summary>
    Public Sub New(model As Model)
        MyBase.New(True)

        Dim table As Table = model.Tables(TableNames.IfcSectionProperties)
        SetTable(table, False)
    End Sub

    'region Properties

    ''' <remarks>Allowed values are defined in the type IfcSectionTypeEnum: UNIFORM - The cross-sectional properties are the same for all distances along the overall member length. TAPERED -  The cross-sectional properties varies along the overall member length.</remarks>
    Public Property [SectionType] As String
        Get
            ' No check ties this value to the profiles; SectionType and both profiles are written
            ' independently.
            Return GetStringValue(AttributeNames.SectionType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(AttributeNames.SectionType, value)
        End Set
    End Property

    ''' <summary>Cross-section at start</summary>
    Public Property [StartProfile] As IfcProfileDef
        Get
            Dim result As IfcProfileDef
            ' Nothing when no start profile is referenced or the row wraps as something other than
            ' IfcProfileDef.
            Dim entity As Ifc4Base = Factory.GetWrapper(GetReferencedRow(AttributeNames.StartProfile))
            If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcProfileDef) Then
                result = DirectCast(entity, IfcProfileDef)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set(value As IfcProfileDef)
            ' Value must not be Nothing, because its Row is read without a check. This setter
            ' therefore cannot clear the reference.
            SetReferencedRow(AttributeNames.StartProfile, value.Row)
        End Set
    End Property

    ''' <summary>Cross-section at end</summary>
    Public Property [EndProfile] As IfcProfileDef
        Get
            Dim result As IfcProfileDef
            ' Same lookup as StartProfile: a missing or foreign row reads as Nothing, not as an
            ' error.
            Dim entity As Ifc4Base = Factory.GetWrapper(GetReferencedRow(AttributeNames.EndProfile))
            If (entity IsNot Nothing) AndAlso (TypeOf (entity) Is IfcProfileDef) Then
                result = DirectCast(entity, IfcProfileDef)
            Else
                result = Nothing
            End If
            Return result
        End Get
        Set(value As IfcProfileDef)
            ' Value must not be Nothing, as for StartProfile.
            SetReferencedRow(AttributeNames.EndProfile, value.Row)
        End Set
    End Property

    'endregion

End Class
End Namespace
