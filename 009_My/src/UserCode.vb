' Event handlers that style grid cells from each row's 已开否 and 作废 flags and swap the context menu
' for non-developer users.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub DrawCell(ByVal e As DrawCellEventArgs)
        If e.Row("已开否") = True Then
            e.Style = "已开"
        End If
        ' Checked after 已开否, so a row with both flags ends up with the 作废 style.
        If e.Row("作废") = True Then
            e.Style = "作废"
        End If
    End Sub

    Public Sub BeforeShowContextMenu(ByVal e As BeforeShowContextMenuEventArgs)
        If User.Type <> UserTypeEnum.Developer Then
            e.ContextMenu = ContextMenus("modify")
        End If
    End Sub
End Module
