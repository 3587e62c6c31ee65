' Slices an Adaptive decimator with an axis-aligned plane. It walks every sheet of every
' classification and cleans that sheet's shapes against the slice coordinate. The orientation code
' picks which axis's clean routine runs.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports jalroNia.Core.Math

Namespace Global.jalroNia.COBie.Decimators
Partial Public Class Adaptive


    Friend Shared Sub Slice(ByRef Parent As Adaptive,
                            ByVal SliceOrientation As Int32,
                            ByVal SliceLocation As Double)

        ' 0 cleans along X for a YZ plane, and 1 cleans along Y for an XZ plane.
        Select Case SliceOrientation
            Case 0
                'YZ Plane
                For Each parentclass In Parent.Classifications

                    For Each parentSheet In parentclass.Sheets

                        parentSheet.Shapes.CleanForX(SliceLocation)

                    Next
                Next

            Case 1
                'XZ Plane
                For Each parentclass In Parent.Classifications

                    For Each parentSheet In parentclass.Sheets

                        parentSheet.Shapes.CleanForY(SliceLocation)

                    Next
                Next


            ' This branch catches every other code, including negatives and values of 2 or more.
            ' For example, orientation 5 slices on the XY plane rather than failing.
            Case Else
                'XY Plane
                For Each parentclass In Parent.Classifications

                    For Each parentSheet In parentclass.Sheets

                        parentSheet.Shapes.CleanForZ(SliceLocation)

                    Next
                Next

        End Select
    End Sub

End Class
End Namespace
