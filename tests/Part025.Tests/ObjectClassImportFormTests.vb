Imports System.Reflection
Imports Xunit

' The object-class dialog Cubifier.Prepare shows (a Friend class of part 025, reached by reflection):
' the user's choice comes back through GetFilterCriteria and GetSelectedObjectClasses.
Public Class ObjectClassImportFormTests

    Private Shared Function NewForm() As Form
        Dim formType As Type = Assembly.Load("025_CubeImport").GetType("BuildingObjectImport.ObjectClassImportForm", True)
        Return DirectCast(Activator.CreateInstance(formType), Form)
    End Function

    Private Shared Function Member(form As Form, name As String) As Object
        Return form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(form)
    End Function

    <Fact>
    Public Sub ImportWithAFilteredSelectionGivesTheClassesMovedIn()
        Dim form As Object = NewForm()
        Try
            form.SetObjectClasses(New List(Of String) From {"IfcWall", "IfcDoor"})
            form.Show()
            Member(form, "uosFiltered").CheckedIndex = 0
            Member(form, "ulvObjectClassesIn").Items.Add("IfcDoor", "IfcDoor")
            DirectCast(Member(form, "ucmdImport"), Button).PerformClick()

            Assert.Equal(DialogResult.OK, form.DialogResult)
            Assert.Equal("SelectedObjects", form.GetFilterCriteria().ToString())
            Assert.Equal(New List(Of String) From {"IfcDoor"}, form.GetSelectedObjectClasses())
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CancelLeavesTheChoiceCancelled()
        Dim form As Object = NewForm()
        Try
            form.SetObjectClasses(New List(Of String) From {"IfcWall"})
            form.Show()
            DirectCast(Member(form, "ucmdCancel"), Button).PerformClick()

            Assert.Equal(DialogResult.Cancel, form.DialogResult)
            Assert.Equal("Cancel", form.GetFilterCriteria().ToString())
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
