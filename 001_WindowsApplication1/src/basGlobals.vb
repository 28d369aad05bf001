' Holds the application-wide constant and shared state, plus helpers used by the forms: resetting
' the target combo on frmAddEdit, toggling list view sort order on a column click, and copying the
' selected InstAllForm.ListView2 row into frmAddEdit.
Option Explicit On 

Imports System.Reflection
Imports System.Net.Mail

Module basGlobals

    Public Const strAppName As String = "ChangeMessageClassPF"
    Public sPrevtxtPickUpText As String
    Public blnRealClick As Boolean
    Public sExchVersion As String
    ''' <summary>
    ''' Shared sorter instance, so the sort column and order persist between clicks.
    ''' </summary>
    Public lvwColumnSorter4 As ListViewColumnSorter = New ListViewColumnSorter
    Public blnExit As Boolean


    ''' <summary>
    ''' Clearing the text first forces a change even when s equals the current text. blnRealClick is
    ''' False only during these assignments.
    ''' </summary>
    Public Sub RefreshComboTargets(ByVal s As String)
        On Error Resume Next
        With frmAddEdit
            blnRealClick = False
            .ComboTargets.Text = ""
            .ComboTargets.Text = s
            blnRealClick = True
        End With
    End Sub

    ''' <summary>
    ''' A repeated click on the sort column flips the order, and a new column starts ascending:
    ''' clicking column 2 twice gives ascending, then descending.
    ''' </summary>
    Public Sub HandleColumnClick(ByRef ColIdx As Integer, ByRef lvwColumnSorter As ListViewColumnSorter, ByVal LV As System.Windows.Forms.ListView)
        On Error Resume Next
        If ColIdx = lvwColumnSorter.SortColumn Then
            If (lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Ascending) Then
                lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Descending
            Else
                lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Ascending
            End If
        Else
            lvwColumnSorter.SortColumn = ColIdx
            lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Ascending
        End If
        LV.Sort()
        Dim cl As ColumnHeader
        Dim blnSelected As Boolean
        For Each cl In LV.Columns
            ' The column whose display position equals ColIdx gets the arrow image and every other
            ' header's image is cleared; the first selected row is then scrolled into view.
            If ColIdx = cl.DisplayIndex Then
                If (lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Ascending) Then
                    cl.ImageKey = "uparrow"
                Else
                    cl.ImageKey = "downarrow"
                End If
                blnSelected = False
                If LV.SelectedItems.Count > 0 Then
                    blnSelected = LV.SelectedItems(0).Selected
                End If
                If blnSelected Then LV.SelectedItems(0).EnsureVisible()
            Else
                cl.ImageKey = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requires a selected row in ListView2, because SelectedItems(0) is read without a check.
    ''' Subitems 1 to 3 supply the headers, the action and the URL.
    ''' </summary>
    Public Sub FillOutTheForm()
        Dim strURL As String
        '
        With frmAddEdit
            .ComboSMTPHeaders.Text = Trim$(InstAllForm.ListView2.SelectedItems(0).SubItems(1).Text)
            .ComboAction.Text = Trim$(InstAllForm.ListView2.SelectedItems(0).SubItems(2).Text)
            strURL = Trim$(InstAllForm.ListView2.SelectedItems(0).SubItems(3).Text)
            '
            If Not .ComboAction.Text = "delete" Then
                Call RefreshComboTargets(strURL)
            End If
            .txtPrevURL.Text = strURL
        End With
    End Sub

End Module
