Imports System.IO
Imports WindowsApplication1.My

''' <summary>The jobs of the setup program, each through its own window as a user runs it.</summary>
Public Class SetupProgramTests
    ''' <summary>
    ''' The exact text Label8 must show once the COM+ object exists; Job03 and Job04 compare against
    ''' it after an install and after reopening the window.
    ''' </summary>
    Private Const Installed As String = "COM+ object ""ChangeMessageClassPF"" is installed."

    ''' <summary>Selects a rule as a click on its row does.</summary>
    Private Shared Sub SelectRule(ByVal form As InstAllForm, ByVal index As Integer)
        ' Setting Selected only changes the selection. The form's own handling of a click on the
        ' list is reached through the protected OnClick that Raise invokes, and cmdEdit and
        ' cmdDelete then act on this row.
        form.ListView2.Items(index).Selected = True
        Raise(form.ListView2, "OnClick", EventArgs.Empty)
    End Sub

    Private Shared Function Install(ByVal form As InstAllForm) As InstAllForm
        ' PerformClick runs the install synchronously. The caption flipping to Uninstall is the
        ' sign that it worked, and returning the form lets callers chain Install(OpenMainForm()).
        form.btnInstall.PerformClick()
        Assert.Equal("Uninstall", form.btnInstall.Text)
        Return form
    End Function

    <Fact>
    Public Sub Job01_StartOpensTheWindowWithItsGroupsAndComputedStatus()
        ' One folder keeps the folder list from being empty. WriteRules with no lines deletes the
        ' rules file, so rules from an earlier test cannot leak in.
        NewStore("TEST Items")
        WriteRules()
        Dim form As InstAllForm = OpenMainForm()
        Assert.Equal("ChangeMessageClassPF setup (DEMO)", form.Text)
        Assert.True(form.GroupBox1.Visible AndAlso form.GroupBox6.Visible AndAlso form.GroupBox3.Visible)
        ' The catalog is new and empty, so the status names the missing COM+ object even though
        ' the rules file is missing too.
        Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", form.ToolStripStatusLabel3.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub Job02_BatchModeArgumentEndsTheTitle()
        NewStore("TEST Items")
        ' The built program runs as its own process with /b. The mode can then only be seen from
        ' outside, in the window title.
        Dim program As Process = StartProgram("WindowsApplication1.exe /b")
        Try
            Dim windows As String = ""
            Dim until As Date = Now.AddSeconds(60)
            ' Polls the window tree every half second for up to a minute. The title is matched
            ' with its quotes, as xwininfo prints names, so a longer title that merely begins the
            ' same way does not pass.
            Do Until windows.Contains("""ChangeMessageClassPF setup (DEMO) - batch mode""") OrElse Now > until
                Threading.Thread.Sleep(500)
                ' Each pass starts a fresh xwininfo, and ReadToEnd returns once that process has
                ' written all its output.
                Dim xwininfo As Process = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                windows = xwininfo.StandardOutput.ReadToEnd()
            Loop
            Assert.Contains("""ChangeMessageClassPF setup (DEMO) - batch mode""", windows)
        Finally
            ' Kill runs in Finally so the window never outlives the test, whether the title
            ' appeared or the wait timed out.
            program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Job03_InstallCreatesTheComPlusApplicationWithThePriority()
        ' With no folders, NewStore still points COMADMIN_CATALOG at a new empty catalog, so the
        ' button starts as Install.
        NewStore()
        Dim form As InstAllForm = OpenMainForm()
        Assert.Equal("Install", form.btnInstall.Text)
        ' The priority is typed before installing. After the install the box is locked and no
        ' error text is written.
        form.txtPriority.Text = "123"
        Install(form)
        Assert.Equal(Installed, form.Label8.Text)
        Assert.False(form.txtPriority.Enabled)
        Assert.Equal("", form.txtErr.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub Job04_InstallOutlivesTheWindowUntilUninstalled()
        NewStore()
        Dim form As InstAllForm = OpenMainForm()
        form.txtPriority.Text = "123"
        ' Closing the window must not remove the installation: a second window on the same catalog
        ' reads back both the installed status and the priority 123.
        Install(form).Close()
        form = OpenMainForm()
        Assert.Equal(Installed, form.Label8.Text)
        Assert.Equal("123", form.txtPriority.Text)
        ' On an installed catalog the same button uninstalls, and the caption goes back to
        ' Install.
        form.btnInstall.PerformClick()
        Assert.Equal("Install", form.btnInstall.Text)
        form.Close()
        ' A third window confirms that the uninstall reached the catalog, with the status again
        ' naming the missing COM+ object.
        form = OpenMainForm()
        Assert.Equal("COM+ object ""ChangeMessageClassPF"" is not installed.", form.Label8.Text)
        Assert.Equal("Status: stopped. Reason: COM+ object is not installed.", form.ToolStripStatusLabel3.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub WithoutTheSinkDllInstallIsOffAndTheErrorNamesIt()
        NewStore()
        Dim dll As String = Path.Combine(OutputFolder, "ChangeMessageClassPF.dll")
        ' The DLL is moved aside rather than deleted, and Finally moves it back so that later
        ' tests can still install.
        File.Move(dll, dll & ".away")
        Try
            Dim form As InstAllForm = OpenMainForm()
            ' The check happens as the window opens: Install is off, the error box names the file,
            ' and Command3, which Job14 shows clearing errors, is visible.
            Assert.False(form.btnInstall.Enabled)
            Assert.Contains("ChangeMessageClassPF.dll not found. COM+ object installation is impossible.", form.txtErr.Text)
            Assert.True(form.Command3.Visible)
            form.Close()
        Finally
            File.Move(dll & ".away", dll)
        End Try
    End Sub

    <Fact>
    Public Sub Job05_RulesLoadFromTheIniFileUpToTheFirstGap()
        NewStore()
        ' With no rules file, the installed component reports that it is stopped for lack of
        ' rules.
        WriteRules()
        Dim form As InstAllForm = Install(OpenMainForm())
        Assert.Empty(form.ListView2.Items)
        Assert.Equal("Status: stopped. Reason: no rules.", form.ToolStripStatusLabel3.Text)
        ' Keys match without regard to case (origmsgclass2, ACTION2). Rule 3 is missing, so
        ' loading stops after rule 2 and rule 4 is never read.
        WriteRules("OrigMsgClass1=IPM.Post", "Action1=convert to", "TargetMsgClass1=IPM.Note",
                   "origmsgclass2=Report.IPM.Note.DR", "ACTION2=delete", "TargetMsgClass2=<NULL>",
                   "OrigMsgClass4=IPM.Task", "Action4=delete", "TargetMsgClass4=<NULL>")
        ' The file is rewritten behind the open window; only cmdRefreshRules makes the list read
        ' it again.
        form.cmdRefreshRules.PerformClick()
        ' Columns 1 to 3 hold the source class, the action and the target; column 0 holds the rule
        ' number, as Job06 shows.
        Assert.Equal({"IPM.Post", "Report.IPM.Note.DR"}, Rows(form.ListView2, 1))
        Assert.Equal({"convert to", "delete"}, Rows(form.ListView2, 2))
        Assert.Equal({"IPM.Note", "<NULL>"}, Rows(form.ListView2, 3))
        ' An installed component with at least one loaded rule reports started.
        Assert.Equal("Status: started", form.ToolStripStatusLabel3.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub Job06_AddedDeleteRuleIsSavedWithNullTarget()
        NewStore()
        WriteRules()
        Dim form As InstAllForm = OpenMainForm()
        ' The modal dialog blocks PerformClick until it closes. Answering therefore starts its
        ' timer first, and the answer runs from that timer inside the dialog's message loop.
        Dim dialog As Form = Answering(Sub(d)
                                           Dim rule As frmAddEdit = CType(d, frmAddEdit)
                                           rule.ComboSMTPHeaders.Text = "Report.IPM.Note.DR"
                                           ' Index 1 is the delete action, as the saved file below
                                           ' shows, and choosing it hides the target combo.
                                           rule.ComboAction.SelectedIndex = 1
                                           Assert.False(rule.ComboTargets.Visible)
                                           rule.cmdOK.PerformClick()
                                       End Sub, Sub() form.cmdAdd.PerformClick())
        Assert.Equal("New Rule", dialog.Text)
        Assert.True(form.Enabled)
        ' ReadRules folds CRLF into LF so the whole file can be compared exactly. The section
        ' header is written because the file did not exist, and a delete rule is saved with <NULL>
        ' as its target.
        Assert.Equal("[ChangeMessageClassPF RuleSet1]" & vbLf & "OrigMsgClass1=Report.IPM.Note.DR" & vbLf & "Action1=delete" & vbLf & "TargetMsgClass1=<NULL>" & vbLf, ReadRules())
        ' Column 0 is the rule number, starting at 1.
        Assert.Equal({"1"}, Rows(form.ListView2, 0))
        form.Close()
    End Sub

    <Fact>
    Public Sub Job07_EditedRuleIsSaved()
        NewStore()
        WriteRules("OrigMsgClass1=IPM.Post", "Action1=convert to", "TargetMsgClass1=IPM.Note",
                   "OrigMsgClass2=IPM.Task", "Action2=convert to", "TargetMsgClass2=IPM.Note")
        Dim form As InstAllForm = OpenMainForm()
        ' Selects the second rule for cmdEdit. The dialog must open filled with that rule's class
        ' and target.
        SelectRule(form, 1)
        Dim dialog As Form = Answering(Sub(d)
                                           Dim rule As frmAddEdit = CType(d, frmAddEdit)
                                           Assert.Equal("IPM.Task", rule.ComboSMTPHeaders.Text)
                                           Assert.Equal("IPM.Note", rule.ComboTargets.Text)
                                           rule.ComboTargets.Text = "IPM.Appointment"
                                           ' Coming back to the dialog keeps the edit.
                                           Raise(rule, "OnActivated", EventArgs.Empty)
                                           Assert.Equal("IPM.Appointment", rule.ComboTargets.Text)
                                           rule.cmdOK.PerformClick()
                                       End Sub, Sub() form.cmdEdit.PerformClick())
        Assert.Equal("Edit Rule", dialog.Text)
        ' Only the edited rule changes in the file; rule 1 keeps its target, and the list shows
        ' the new value in column 3.
        Assert.Contains("TargetMsgClass2=IPM.Appointment" & vbLf, ReadRules())
        Assert.Contains("TargetMsgClass1=IPM.Note" & vbLf, ReadRules())
        Assert.Equal({"IPM.Note", "IPM.Appointment"}, Rows(form.ListView2, 3))
        form.Close()
    End Sub

    <Fact>
    Public Sub Job08_SelectedRuleIsDeletedOnlyAfterYes()
        NewStore()
        WriteRules("OrigMsgClass1=IPM.Post", "Action1=convert to", "TargetMsgClass1=IPM.Note",
                   "OrigMsgClass2=IPM.Task", "Action2=delete", "TargetMsgClass2=<NULL>")
        Dim form As InstAllForm = OpenMainForm()
        SelectRule(form, 0)
        ' Answering No to the confirmation leaves both rules in place.
        Answering(Sub(d) d.DialogResult = DialogResult.No, Sub() form.cmdDelete.PerformClick())
        Assert.Equal(2, form.ListView2.Items.Count)
        ' Row 0 is selected afresh, so the confirmed delete acts on the same rule whatever the
        ' refused one did to the selection.
        SelectRule(form, 0)
        Answering(Sub(d) d.DialogResult = DialogResult.Yes, Sub() form.cmdDelete.PerformClick())
        ' The remaining rule is renumbered to 1, keeping the file free of gaps; Job05 shows that a
        ' gap ends loading.
        Assert.Equal("[ChangeMessageClassPF RuleSet1]" & vbLf & "OrigMsgClass1=IPM.Task" & vbLf & "Action1=delete" & vbLf & "TargetMsgClass1=<NULL>" & vbLf, ReadRules())
        Assert.Equal({"IPM.Task"}, Rows(form.ListView2, 1))
        form.Close()
    End Sub

    <Fact>
    Public Sub Job09_AllRulesAreDeletedAfterYes()
        NewStore()
        WriteRules("OrigMsgClass1=IPM.Post", "Action1=convert to", "TargetMsgClass1=IPM.Note")
        Dim form As InstAllForm = OpenMainForm()
        ' cmdDeleteAll asks once for the whole list. The file check only requires that no rule key
        ' remains, so an empty file, a bare header or no file all pass.
        Answering(Sub(d) d.DialogResult = DialogResult.Yes, Sub() form.cmdDeleteAll.PerformClick())
        Assert.Empty(form.ListView2.Items)
        Assert.DoesNotContain("MsgClass", ReadRules())
        form.Close()
    End Sub

    <Fact>
    Public Sub Job10_FolderListShowsRegistrationsAndTestFolders()
        ' Backslashed names are list paths, which NewStore turns into directories. Only Sales\EU
        ' gets a registration item.
        Dim store As String = NewStore("TEST Items", "Sales", "Sales\EU", "Sales\TEST EU")
        File.WriteAllText(Path.Combine(store, "Sales/EU", RegItem), "")
        Dim form As InstAllForm = OpenMainForm()
        ' Column 0 holds the full path, sorted ascending; column 1 holds its last segment.
        Assert.Equal({"Sales", "Sales\EU", "Sales\TEST EU", "TEST Items"}, Rows(form.ListView3, 0))
        Assert.Equal({"Sales", "EU", "TEST EU", "TEST Items"}, Rows(form.ListView3, 1))
        ' A row is checked when its folder holds the registration item. Bold goes by the last
        ' segment starting with TEST, so Sales\TEST EU is bold and Sales is not.
        Assert.Equal({False, True, False, False}, form.ListView3.Items.Cast(Of ListViewItem).Select(Function(i) i.Checked).ToArray())
        Assert.Equal({False, False, True, True}, form.ListView3.Items.Cast(Of ListViewItem).Select(Function(i) i.Font.Bold).ToArray())
        ' A registration added on disk shows only after cmdRefreshFolders; in the sorted order,
        ' row 3 is TEST Items.
        File.WriteAllText(Path.Combine(store, "TEST Items", RegItem), "")
        form.cmdRefreshFolders.PerformClick()
        Assert.True(form.ListView3.Items(3).Checked)
        form.Close()
    End Sub

    <Fact>
    Public Sub Job11_ColumnClickSortsAndFlipsTheOrder()
        NewStore("TEST Items", "Sales", "Sales\EU")
        Dim form As InstAllForm = OpenMainForm()
        Assert.Equal({"Sales", "Sales\EU", "TEST Items"}, Rows(form.ListView3, 0))
        ' The list opens sorted by column 0 ascending, marked by the uparrow image.
        Assert.Equal("uparrow", form.ListView3.Columns(0).ImageKey)
        ' Clicking the sorted column reverses it. Clicking another column sorts that one ascending
        ' and clears the old column's arrow.
        Raise(form.ListView3, "OnColumnClick", New ColumnClickEventArgs(0))
        Assert.Equal({"TEST Items", "Sales\EU", "Sales"}, Rows(form.ListView3, 0))
        Assert.Equal("downarrow", form.ListView3.Columns(0).ImageKey)
        Raise(form.ListView3, "OnColumnClick", New ColumnClickEventArgs(1))
        Assert.Equal({"EU", "Sales", "TEST Items"}, Rows(form.ListView3, 1))
        Assert.Equal("", form.ListView3.Columns(0).ImageKey)
        Assert.Equal("uparrow", form.ListView3.Columns(1).ImageKey)
        form.Close()
    End Sub

    ''' <summary>Clicks a row's check box through the list's own mouse handling, the way Mono takes a user's click.</summary>
    Private Shared Sub ClickCheckBox(ByVal list As ListView, ByVal index As Integer)
        ' Mono draws the rows on the non-public child control item_control. The box's area comes
        ' from ListViewItem's non-public CheckRectReal, so the press lands where a user's would.
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim rows As Control = CType(GetType(ListView).GetField("item_control", flags).GetValue(list), Control)
        Dim box As Rectangle = CType(GetType(ListViewItem).GetProperty("CheckRectReal", flags).GetValue(list.Items(index), Nothing), Rectangle)
        ' Down and up are sent at the centre of the box; integer division keeps the point inside
        ' it.
        Dim click As New MouseEventArgs(MouseButtons.Left, 1, box.X + box.Width \ 2, box.Y + box.Height \ 2, 0)
        Raise(rows, "OnMouseDown", click)
        Raise(rows, "OnMouseUp", click)
        ' DoEvents lets work posted by the click run before the caller checks the row.
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Job12_OnlyBoldFoldersCanBeMarked()
        Dim store As String = NewStore("Sales", "TEST Items", "TEST Old")
        ' Sorted rows: Sales (0, not bold), TEST Items (1, bold, unchecked) and TEST Old (2, bold,
        ' checked because it is registered).
        File.WriteAllText(Path.Combine(store, "TEST Old", RegItem), "")
        Dim form As InstAllForm = OpenMainForm()
        Dim items As ListView.ListViewItemCollection = form.ListView3.Items
        ' Not installed: a registration can only be marked for removal, a check is refused.
        ClickCheckBox(form.ListView3, 1)
        ' Not installed: the check on TEST Items is refused, the row is not marked red, and Change
        ' stays off.
        Assert.False(items(1).Checked)
        Assert.NotEqual(Color.Red, items(1).ForeColor)
        Assert.False(form.btnChange.Enabled)
        ' Unchecking the registered TEST Old is allowed. Red marks a pending change and turns
        ' Change on.
        ClickCheckBox(form.ListView3, 2)
        Assert.False(items(2).Checked)
        Assert.Equal(Color.Red, items(2).ForeColor)
        Assert.True(form.btnChange.Enabled)

        ' After the install, a folder refresh makes the rows follow the installed state.
        Install(form).cmdRefreshFolders.PerformClick()
        ' Sales is not a TEST folder: the click brings up a message box, answered with OK, and the
        ' row stays unchecked and unmarked.
        Answering(Sub(d) d.DialogResult = DialogResult.OK, Sub() ClickCheckBox(form.ListView3, 0))
        Assert.False(items(0).Checked)
        Assert.NotEqual(Color.Red, items(0).ForeColor)
        Assert.False(form.btnChange.Enabled)
        ' Once installed, TEST Items can be checked, and it turns red as a pending change.
        ClickCheckBox(form.ListView3, 1)
        Assert.True(items(1).Checked)
        Assert.Equal(Color.Red, items(1).ForeColor)
        Assert.True(form.btnChange.Enabled)

        ' The first click unchecks every bold row, and the caption then offers Check All. TEST Old
        ' stays red because it is registered on disk but now unchecked.
        form.cmdCheckAll.PerformClick()
        Assert.Equal("Check All", form.cmdCheckAll.Text)
        Assert.False(items(1).Checked OrElse items(2).Checked)
        Assert.Equal(Color.Red, items(2).ForeColor)
        ' The second click checks both bold rows again.
        form.cmdCheckAll.PerformClick()
        Assert.True(items(1).Checked AndAlso items(2).Checked)
        form.Close()
    End Sub

    <Fact>
    Public Sub Job13_ChangeRegistersTheFolderAndRestoresTheUsersRights()
        Dim store As String = NewStore("TEST Items")
        Dim permissions As String = Path.Combine(store, "TEST Items", ".permissions")
        ' Each line is a name and a role, tab-separated: the current user as Editor and Default as
        ' Reviewer.
        File.WriteAllText(permissions, CurrentUser() & vbTab & "Editor" & vbLf & "Default" & vbTab & "Reviewer" & vbLf)
        Dim form As InstAllForm = Install(OpenMainForm())
        form.txtPriority.Text = "7"
        ' Checked is set directly, not through ClickCheckBox, so only the Change path is
        ' exercised.
        form.ListView3.Items(0).Checked = True
        form.btnChange.PerformClick()
        ' The item holds tab-separated property lines. It must name the sink class, the onsyncsave
        ' method and the typed priority 7.
        Dim registration As String = File.ReadAllText(Path.Combine(store, "TEST Items", RegItem))
        Assert.Contains("http://schemas.microsoft.com/exchange/events/SinkClass" & vbTab & "ChangeMessageClassPF.ChangeMessageClassPF.ChangeMessageClassPFCls", registration)
        Assert.Contains("http://schemas.microsoft.com/exchange/events/EventMethod" & vbTab & "onsyncsave", registration)
        Assert.Contains("http://schemas.microsoft.com/exchange/events/priority" & vbTab & "7", registration)
        ' The lines are compared after sorting, so only the set of rights must match what it was
        ' before the change. The row then turns black and Change goes off.
        Assert.Equal({CurrentUser() & vbTab & "Editor", "Default" & vbTab & "Reviewer"}.OrderBy(Function(l) l), File.ReadAllLines(permissions).OrderBy(Function(l) l))
        Assert.Equal(Color.Black, form.ListView3.Items(0).ForeColor)
        Assert.False(form.btnChange.Enabled)

        form.ListView3.Items(0).Checked = False
        ' Unchecking and a second Change remove the item. The current user's Editor line must
        ' survive, and no error is reported.
        form.btnChange.PerformClick()
        Assert.False(File.Exists(Path.Combine(store, "TEST Items", RegItem)))
        Assert.Contains(CurrentUser() & vbTab & "Editor", File.ReadAllLines(permissions))
        Assert.Equal("", form.txtErr.Text)

        ' A typographic quote in a folder's name is a quote to the shell as well.
        Dim quoted As String = Path.Combine(store, "TEST O" & ChrW(&H2019) & "Neil")
        ' This folder is created after the window opened, so only the refresh shows it; it sorts
        ' after TEST Items as row 1.
        Directory.CreateDirectory(quoted)
        File.WriteAllText(Path.Combine(quoted, ".permissions"), CurrentUser() & vbTab & "Editor" & vbLf)
        form.cmdRefreshFolders.PerformClick()
        form.ListView3.Items(1).Checked = True
        form.btnChange.PerformClick()
        Assert.True(File.Exists(Path.Combine(quoted, RegItem)))
        ' The rights must come back exactly as they were: a single Editor line.
        Assert.Equal({CurrentUser() & vbTab & "Editor"}, File.ReadAllLines(Path.Combine(quoted, ".permissions")))
        form.Close()
    End Sub

    <Fact>
    Public Sub Job14_ChangeErrorsGoToTheErrorBoxUntilClearErrors()
        Dim store As String = NewStore("TEST Items")
        Dim form As InstAllForm = Install(OpenMainForm())
        form.ListView3.Items(0).Checked = True
        ' The folder is deleted while the window is open.
        Directory.Delete(Path.Combine(store, "TEST Items"))
        ' Change fails for the missing folder. The error names the folder, the error box and
        ' Command3 are shown, and the row reverts to unchecked while staying red.
        form.btnChange.PerformClick()
        Assert.Contains("TEST Items - ERROR", form.txtErr.Text)
        Assert.True(form.txtErr.Visible AndAlso form.Command3.Visible)
        Assert.False(form.ListView3.Items(0).Checked)
        Assert.Equal(Color.Red, form.ListView3.Items(0).ForeColor)
        ' Command3 empties and hides the error box, and hides itself too.
        form.Command3.PerformClick()
        Assert.Equal("", form.txtErr.Text)
        Assert.False(form.txtErr.Visible OrElse form.Command3.Visible)
        ' Command2 closes and disposes the window, so this test needs no Close.
        form.Command2.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub Job15_WebLinkOpensInTheBrowser()
        NewStore()
        Dim browser As String = Path.Combine(Path.GetTempPath(), "browser-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(browser)
        ' A shell script named IEXPLORE.EXE in a new temporary folder writes its arguments to a
        ' file named opened. Putting that folder first on PATH makes it the program that is found.
        File.WriteAllText(Path.Combine(browser, "IEXPLORE.EXE"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & browser & "/opened""" & vbLf)
        ' WaitForExit makes sure the script is executable before the click.
        Process.Start("chmod", "+x """ & browser & "/IEXPLORE.EXE""").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", browser & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim form As InstAllForm = OpenMainForm()
        form.ToolStripStatusLabel2.PerformClick()
        ' The browser is a separate process, so the test waits for its file instead of checking at
        ' once.
        WaitFor(Function() File.Exists(Path.Combine(browser, "opened")))
        ' Trim drops the newline that echo adds.
        Assert.Equal("http://www.garnovo.com", File.ReadAllText(Path.Combine(browser, "opened")).Trim())
        form.Close()
    End Sub

    <Fact>
    Public Sub PriorityIsKeptBetween0And65535()
        NewStore()
        Dim form As InstAllForm = OpenMainForm()
        form.txtPriority.Text = "70000"
        ' Clamping runs on key up: 70000 becomes the upper bound 65535.
        Raise(form.txtPriority, "OnKeyUp", New KeyEventArgs(Keys.D0))
        Assert.Equal("65535", form.txtPriority.Text)
        form.txtPriority.Text = "00000"
        ' Mouse up normalises too: 00000 loses its leading zeros and becomes 0.
        Raise(form.txtPriority, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.Equal("0", form.txtPriority.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub RuleDialogAllowsOkOnlyWithClassAndTarget()
        NewStore()
        WriteRules()
        Dim form As InstAllForm = OpenMainForm()
        Answering(Sub(d)
                      Dim rule As frmAddEdit = CType(d, frmAddEdit)
                      ' A new rule starts with OK off, and a class of only spaces keeps it off.
                      Assert.False(rule.cmdOK.Enabled)
                      rule.ComboSMTPHeaders.Text = " "
                      Assert.False(rule.cmdOK.Enabled)
                      rule.ComboSMTPHeaders.Text = "IPM.Note.Custom"
                      Assert.True(rule.cmdOK.Enabled)
                      ' Even with a class set, clearing the target turns OK off again.
                      rule.ComboTargets.Text = ""
                      Assert.False(rule.cmdOK.Enabled)
                      ' Cancel must leave both the list and the file untouched; ReadRules gives an
                      ' empty string while no file exists.
                      rule.cmdCancel.PerformClick()
                  End Sub, Sub() form.cmdAdd.PerformClick())
        Assert.Empty(form.ListView2.Items)
        Assert.Equal("", ReadRules())
        form.Close()
    End Sub
End Class
