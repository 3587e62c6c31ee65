' Describes a procedure process with an identifier, a type and a user-defined type, all stored as
' strings in the row. Construction passes the flag value through IfcProcess up to IfcObject and
' then binds this entity's table from the model.
Option Strict Off
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>
''' Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3.IfcProcedure is a Semantic data model object
'''</summary>
'''<remarks>
''' <para>ifc ifcprocedure ifcprocess Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3 Belritro.Simplebim.Developer.Core.Libraries.IFC2x3</para>
'''</remarks>   ''' <seealso cref="IfcProcedure"/>
Public Class IfcProcedure
    Inherits IfcProcess

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The flag call comes first because Visual Basic requires the base constructor call to be the
    ''' opening statement, so SetTable has to follow it.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True) ' just set table and RowID - properties will be set for newly created instance
        Dim IfcProcedure_tbl As Table = model.Tables(OMFR_IfcProcedure)
        SetTable(IfcProcedure_tbl, False)

    End Sub

    Public Property ProcedureID As String
        Get
            Return GetStringValue(OMFR_IfcProcedure_ProcedureID)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcProcedure_ProcedureID, v)
        End Set
    End Property

    ''' <summary>
    ''' The type is stored as free text. Nothing here checks the value against the enumeration, so
    ''' any string given is passed on to the row.
    ''' </summary>
    Public Property ProcedureType As String  ' IfcProcedureTypeEnum
        Get
            Return GetStringValue(OMFR_IfcProcedure_ProcedureType)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcProcedure_ProcedureType, v)
        End Set
    End Property

    ''' <summary>
    ''' This column is independent of ProcedureType, and setting one of the two does not touch the
    ''' other.
    ''' </summary>
    Public Property UserDefinedProcedureType As String
        Get
            Return GetStringValue(OMFR_IfcProcedure_UserDefinedProcedureType)
        End Get
        Set(v As String)
            SetStringValueIfChanged(OMFR_IfcProcedure_UserDefinedProcedureType, v)
        End Set
    End Property

End Class
End Namespace
