Imports System.IO
Imports System.Reflection
Imports WindowsApplication1.My

''' <summary>
''' What the tests share: a store and rules file of their own, the main window opened as the
''' program opens it, and answers to the modal dialogs that it shows.
''' </summary>
Module Harness
    Public ReadOnly OutputFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly IniFile As String = Path.Combine(OutputFolder, "ChangeMessageClassPF.ini")
    Public Const RegItem As String = "ChangeMessageClassPF.reg"

    ''' <summary>The user name that the setup program takes for the current user.</summary>
    Public Function CurrentUser() As String
        Dim name As String = Security.Principal.WindowsIdentity.GetCurrent.Name
        Return name.Substring(name.LastIndexOf("\"c) + 1)
    End Function

    ''' <summary>
    ''' Makes a new store with these folders and points EXCHANGE_STORE at it, and COMADMIN_CATALOG
    ''' at a COM+ catalog of its own, empty.
    ''' </summary>
    Public Function NewStore(ByVal ParamArray folders() As String) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "store-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        For Each folder As String In folders
            Directory.CreateDirectory(Path.Combine(root, folder.Replace("\"c, "/"c)))
        Next
        Environment.SetEnvironmentVariable("EXCHANGE_STORE", root)
        Environment.SetEnvironmentVariable("COMADMIN_CATALOG", root & ".catalog")
        Return root
    End Function

    ''' <summary>Writes the rules file with these lines in the rules section, or deletes it.</summary>
    Public Sub WriteRules(ByVal ParamArray lines() As String)
        File.Delete(IniFile)
        If lines.Length > 0 Then File.WriteAllLines(IniFile, New String() {"[ChangeMessageClassPF RuleSet1]"}.Concat(lines))
    End Sub

    Public Function ReadRules() As String
        Return If(File.Exists(IniFile), File.ReadAllText(IniFile).Replace(vbCrLf, vbLf), "")
    End Function

    ''' <summary>Opens a new main window and waits for its first activation.</summary>
    Public Function OpenMainForm() As InstAllForm
        MyProject.Forms.InstAllForm = Nothing
        MyProject.Forms.frmAddEdit = Nothing
        Dim form As InstAllForm = MyProject.Forms.InstAllForm
        form.Show()
        WaitFor(Function() form.blnNotFirstTime AndAlso form.Cursor.Equals(Cursors.Default))
        Return form
    End Function

    Public Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(30)
        Do Until condition() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(condition(), "timed out")
    End Sub

    ''' <summary>
    ''' Runs action; the first modal dialog that it opens is handed to answer once it has been
    ''' active for a tick of the timer, and closed if answer fails.
    ''' </summary>
    Public Function Answering(ByVal answer As Action(Of Form), ByVal action As Action) As Form
        Dim dialog As Form = Nothing, seen As Form = Nothing
        Dim failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim active As Form = Form.ActiveForm
                                   If active Is Nothing OrElse Not active.Modal Then Return
                                   If seen IsNot active Then
                                       seen = active
                                       Return
                                   End If
                                   timer.Stop()
                                   dialog = active
                                   Try
                                       answer(dialog)
                                   Catch e As Exception
                                       failure = e
                                       dialog.Close()
                                   End Try
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
        If failure IsNot Nothing Then Throw New Exception("The dialog's answer failed.", failure)
        Assert.NotNull(dialog)
        Return dialog
    End Function

    ''' <summary>Raises a control's event as a user's action would, through its protected On method.</summary>
    Public Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {args.GetType()}, Nothing).Invoke(target, New Object() {args})
    End Sub

    Public Function Rows(ByVal list As ListView, ByVal column As Integer) As String()
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(column).Text).ToArray()
    End Function

    ''' <summary>Runs a program of the output folder under Mono and returns the process.</summary>
    Public Function StartProgram(ByVal arguments As String) As Process
        Dim info As New ProcessStartInfo("mono", arguments) With {.WorkingDirectory = OutputFolder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Return Process.Start(info)
    End Function
End Module
