''' <summary>
''' Saves the rows of InstAllForm.ListView2 to ChangeMessageClassPF.ini in the application folder
''' and loads them back. Each row becomes three keys in the section ChangeMessageClassPF RuleSet1,
''' numbered from 1, so the second row is stored as OrigMsgClass2, Action2 and TargetMsgClass2. Both
''' routines set the shared sIniFile path before they use it, and RestoreSettings rebuilds the list
''' from those keys.
''' </summary>
Module basSettings

    Public Sub SaveSettings(ByVal LV As ListView)

        'On Error Resume Next

        Dim I As Integer
        Dim j As Integer
        Dim sSectionName As String
        Dim sFieldName As String
        Dim sFieldValue As String

        ' This is the index of the last row, so an empty list gives -1 and the loop writes
        ' nothing.
        j = InstAllForm.ListView2.Items.Count - 1
        ' blnRealClick is held False while the rows are written and set back to True once they are
        ' done.
        blnRealClick = False
        sIniFile = ThisApp.AppPath & "\ChangeMessageClassPF.ini"
        sSectionName = "ChangeMessageClassPF RuleSet1"
        With InstAllForm.ListView2.Items
            For I = 0 To j
                ' Keys are numbered I + 1, so the row at index 0 is saved as OrigMsgClass1, which
                ' matches the 1-based numbering RestoreSettings reads. Sub-items 1 to 3 hold the
                ' three rule fields.
                sFieldName = "OrigMsgClass" & CStr(I + 1)
                sFieldValue = .Item(I).SubItems(1).Text
                ProfileSaveItem(sSectionName, sFieldName, sFieldValue, sIniFile)
                sFieldName = "Action" & CStr(I + 1)
                sFieldValue = .Item(I).SubItems(2).Text
                ProfileSaveItem(sSectionName, sFieldName, sFieldValue, sIniFile)
                sFieldName = "TargetMsgClass" & CStr(I + 1)
                sFieldValue = .Item(I).SubItems(3).Text
                ProfileSaveItem(sSectionName, sFieldName, sFieldValue, sIniFile)
            Next
        End With
        blnRealClick = True
    End Sub

    Public Sub RestoreSettings(ByVal LV As ListView)


        Dim I As Integer
        Dim LVItem As New ListViewItem
        Dim LVSubItem As New ListViewItem.ListViewSubItem
        Dim sSectionName As String
        Dim sFieldName As String
        Dim sOrigMsgClass As String
        Dim sAction As String
        Dim sTargetMsgClass As String

        RestartComPlusApp("ChangeMessageClassPF")
        sIniFile = ThisApp.AppPath & "\ChangeMessageClassPF.ini"
        sSectionName = "ChangeMessageClassPF RuleSet1"
        With InstAllForm.ListView2.Items
            .Clear()

            ' Rows are read in number order, and the first number whose three values are all empty
            ' ends the loop. A gap in the numbering therefore drops every row after it.
            For I = 1 To 32767
                sFieldName = "OrigMsgClass" & CStr(I)
                sOrigMsgClass = ProfileGetItem(sSectionName, sFieldName, "", sIniFile)

                sFieldName = "Action" & CStr(I)
                sAction = ProfileGetItem(sSectionName, sFieldName, "", sIniFile)


                sFieldName = "TargetMsgClass" & CStr(I)
                sTargetMsgClass = ProfileGetItem(sSectionName, sFieldName, "", sIniFile)

                If Len(sOrigMsgClass) < 1 And Len(sAction) < 1 And Len(sTargetMsgClass) < 1 Then
                    Exit For
                End If

                ' The row number becomes the item text and the three values become sub-items 1 to
                ' 3, the layout SaveSettings reads back.
                LVItem = InstAllForm.ListView2.Items.Add(CStr(I))
                LVItem.SubItems.Add(sOrigMsgClass)
                LVItem.SubItems.Add(sAction)
                LVItem.SubItems.Add(sTargetMsgClass)
                LVItem = Nothing
            Next
        End With
        InstAllForm.btnEnable()
    End Sub

End Module
