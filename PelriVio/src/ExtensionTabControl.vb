Imports System.Runtime.CompilerServices
Module ExtensionTabControl
    ''' <summary>
    ''' One list serves every TabControl. A hidden page keeps its control in Tag, and is found again
    ''' by that control and its name.
    ''' </summary>
    Private TabPageList As New List(Of TabPage)
    <Extension()> _
    Public Sub HideTabPage(TControl As TabControl, TPageName As String)
        Dim tmpPage As TabPage = TControl.TabPages(TPageName)
        If tmpPage Is Nothing = False Then
            TControl.TabPages.RemoveByKey(TPageName)
            tmpPage.Tag = TControl
            TabPageList.Add(tmpPage)
        End If
    End Sub

    <Extension()> _
    Public Sub ShowTabPage(TControl As TabControl, TPageName As String, Optional Index As Integer = -1)
        Dim TPage As TabPage = TabPageList.Find(Function(tmpPage As TabPage) tmpPage.Name = TPageName AndAlso tmpPage.Tag Is TControl)
        If TPage Is Nothing = False Then
            ' An index of -1 or beyond the current count appends the page at the end.
            If Index >= 0 AndAlso Index < TControl.TabPages.Count Then
                TControl.TabPages.Insert(Index, TPage)
            Else
                TControl.TabPages.Add(TPage)
            End If
            TabPageList.Remove(TPage)
        End If
    End Sub

End Module
