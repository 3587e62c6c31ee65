Option Strict Off
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary> 
''' Definition from IFC4.3.0.0 documentatation for IfcCurveStyleFont.
''' <remarks>          
''' The curve style font defines by its attributes a structured pattern of line segments and gaps between segments.<br> 
''' <img src="..\chunk\IfcCurveStyleFont.png" style="max-width: 1000px; max-height: 1000px;" alt="IfcCurveStyleFont"> 
''' <table border="1"> 
'''  <tr> 
'''    <th>Attributes</th> 
'''    <th>Datatype</th> 
'''     <th>Definition</th> 
'''  </tr> 
'''  <tr> 
'''     <td>Name</td> 
'''     <td>IfcLabel</td> 
'''     <td>Specifies the pre-defined font style to be drawn.</td> 
'''  </tr> 
'''  <tr> 
'''     <td>PatternList</td> 
'''     <td>LIST [1:?] OF <a href="lexical/IfcCurveStyleFontPattern.htm">IfcCurveStyleFontPattern</a></td> 
'''     <td>List of font pattern to be drawn if the style is invoked.</td> 
'''  </tr> 
''' </table> 
''' <br> 
''' <br> 
''' <pre>EXPRESS Specification:
''' <pre class="tabbed">ENTITY IfcCurveStyleFont
''' SUBTYPE OF (IfcPresentationItem);
'''  Name : OPTIONAL IfcLabel;
'''  PatternList : LIST [1:?] OF IfcCurveStyleFontPattern;
''' END_ENTITY;</pre>
''' </pre>
''' </remarks> 
''' </summary> 
Public Class IfcCurveStyleFont
    Inherits IfcPresentationItem

#Region "Constructors"


    ''' <summary>
    ''' Use this constructor to wrap an existing Ifc4 object.
    ''' </summary>
    Public Sub New(ByVal row As Row)

        ' Wraps an existing row. No table is looked up by name on this path.
        MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Use this constructor to create a new empty Ifc4.
    ''' </summary>
    ''' <param name="model">The model to create the wrapped Ifc4 Object in.</param>
    Public Sub New(ByVal model As Model)

        ' The empty base must exist before the table below is bound, since MyBase.New has to come
        ' first.
        MyBase.New(True)

        ' This key must match the model's table name.
        Dim tName As String = "IfcCurveStyleFont"
        ' Try to find the matching table.
        Me.SetTable(model.Tables(tName), False)

    End Sub

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: Specifies the pre-defined font style to be drawn.
    ''' </summary
    Public Property Name As String
        Get
            ' Name is optional in the type description, so callers should handle it being unset.
            Return MyBase.GetStringValue("Name")
        End Get
        Set(ByVal value As String)
            MyBase.SetStringValueIfChanged("Name", value)
        End Set
    End Property
    ''' <summary>
    ''' Definition from IFC4.3.0.0 documentatation: List of font pattern to be drawn if the style is invoked.
    ''' </summary
    Public Property PatternList As List(Of IfcCurveStyleFontPattern)
        Get
            ' A new list is built per read. Changes to it are not stored until the property is
            ' assigned.
            Dim result As New List(Of IfcCurveStyleFontPattern)
            Dim rows As List(Of Row) = MyBase.GetReferencedRowList("PatternList")
            ' When there are no rows, the result is an empty list, never Nothing.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                For Each row As Row In rows
                    Dim RelatingWrapper As Ifc4Base = Ifc4.Factory.GetWrapper(row)
                    ' Rows that do not wrap to an IfcCurveStyleFontPattern are dropped. With 5
                    ' stored rows and one of another type, the list holds 4, in stored order.
                    If RelatingWrapper IsNot Nothing AndAlso TypeOf RelatingWrapper Is IfcCurveStyleFontPattern Then
                        result.Add(DirectCast(RelatingWrapper, IfcCurveStyleFontPattern))
                    End If
                Next
            End If
            Return result
        End Get
        Set(ByVal value As List(Of IfcCurveStyleFontPattern))
            ' The stored list is replaced whole, keeping order and duplicates. An empty list
            ' writes no patterns, although the type description requires at least one.
            Dim rows As New List(Of Row)
            ' value and each of its items must not be Nothing.
            For Each listitem In value
                rows.Add(listitem.Row)
            Next
            MyBase.SetReferencedRowList("PatternList", rows)
        End Set
    End Property


#End Region

End Class

End Namespace
