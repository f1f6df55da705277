Imports DevExpress.Web

''' <summary>
''' The four move buttons between a list box of available items and a list box of chosen items
''' (EditScheduleGroup's jobs, EditRole's members, administered roles and administered users),
''' handled on the server: the list boxes keep their items in view state. To the right copies the
''' selected (or all) available items into the chosen list, once each; to the left takes the
''' selected (or all) items out of it. The available list keeps every item, as the pages fill it.
''' A page joins its buttons on every request, before the click events are raised.
''' </summary>
Public Class ListBoxMoves

    Public Shared Sub HandleMoveButtons(ByVal available As ASPxListBox, ByVal chosen As ASPxListBox, ByVal toRight As ASPxButton, ByVal allToRight As ASPxButton, ByVal toLeft As ASPxButton, ByVal allToLeft As ASPxButton)
        AddHandler toRight.Click, Sub() CopyItems(available.SelectedItems, chosen)
        AddHandler allToRight.Click, Sub() CopyItems(available.Items, chosen)
        AddHandler toLeft.Click, Sub()
                                     For Each item As ListEditItem In chosen.SelectedItems
                                         chosen.Items.Remove(item)
                                     Next
                                 End Sub
        AddHandler allToLeft.Click, Sub() chosen.Items.Clear()
    End Sub

    Private Shared Sub CopyItems(ByVal items As IEnumerable(Of ListEditItem), ByVal chosen As ASPxListBox)
        For Each item As ListEditItem In items
            If chosen.Items.FindByValue(item.Value) Is Nothing Then chosen.Items.Add(item.Text, item.Value)
        Next
    End Sub

End Class
