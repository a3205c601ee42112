Imports System.Windows.Controls

''' <summary>
''' The numbering view; its DataContext is a NumElementsViewModel.
''' </summary>
Public Class ucNumElements
    ''' <summary>
    ''' Hands every selected row on to the view model, since several rows can be selected.
    ''' </summary>
    Private Sub lvNumberable_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim vm = TryCast(DataContext, NumElementsViewModel)
        If vm IsNot Nothing Then
            vm.SelectedNumberableItems = lvNumberable.SelectedItems.Cast(Of NumberableElement)().ToList()
        End If
    End Sub
End Class
