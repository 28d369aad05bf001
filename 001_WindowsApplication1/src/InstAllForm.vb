' Manages event registrations for a COM+ sink on public folders from a Windows form. It lists
' public folders through an Exchange management runspace and marks the folders that already hold a
' hidden ChangeMessageClassPF.reg item; the user queues changes by checking rows. On load it opens
' the runspace and derives the server's https and http folder roots, and the first activation
' fills the rule list and the folder list. Rows the user toggles turn red, and btnChange runs
' subRegister: for each red row it swaps the current user's folder rights for Owner, creates or
' deletes the item through ExOLEDB records, and then puts the saved rights back. Every probe,
' create and delete tries the https root first and then the http one, and blnInteractive and the
' shared results field are state that several methods depend on.
Option Explicit On
Imports System.Security
Imports ActiveDs
Imports System.DirectoryServices
Imports ADODB = Interop.adodb


Public Class InstAllForm
    Private lvwColumnSorter1 As New ListViewColumnSorter
    Private lvwColumnSorter3 As New ListViewColumnSorter
    Private intLastSelectedItemIndex1 As Integer = -1
    Private intLastSelectedItemIndex3 As Integer = -1
    ''' <summary>
    ''' Public ExOLEDB connection whose provider is set at the end of Form1_Load; the helpers below
    ''' that create, delete or probe registration items open connections of their own.
    ''' </summary>
    Public cnn1 As New ADODB.Connection
    ''' <summary>
    ''' Set only when the command-line text begins with -b or /b; in the code shown it only changes
    ''' the window title.
    ''' </summary>
    Public blnBatchMode As Boolean
    ''' <summary>
    ''' FolderURL and FolderURL1 are the https and http roots of the public folder tree. Every
    ''' probe, create and delete below tries the https root first and retries with the http one.
    ''' </summary>
    Public FolderURL As String
    Public FolderURL1 As String
    ''' <summary>
    ''' Admin roots for the non_ipm_subtree, again as an https and http pair, built once during
    ''' load.
    ''' </summary>
    Public AdmFolderURL As String
    Public AdmFolderURL1 As String
    Public ComputerName As String
    Public msg As String
    Public strSearchRoot As String
    ''' <summary>
    ''' False until the first Activated event has done the initial refresh, so later activations do
    ''' nothing.
    ''' </summary>
    Public blnNotFirstTime As Boolean
    Public DomainDNSName As String
    ''' <summary>
    ''' Gate for ListView3_ItemCheck. While it is False, Checked values set by code pass through the
    ''' handler untouched. The handler, RefreshFolderList, cmdCheckAll_Click and UncheckRefused drop
    ''' it to False around their own Checked assignments.
    ''' </summary>
    Private blnInteractive As Boolean
    Private sCU As String
    Private rc As System.Management.Automation.Runspaces.RunspaceConfiguration
    Private snapEx As New System.Management.Automation.Runspaces.PSSnapInException
    Private info As System.Management.Automation.PSSnapInInfo
    ''' <summary>
    ''' r is used to build pipelines with typed parameters for the permission cmdlets, while ri runs
    ''' plain command strings on the same runspace.
    ''' </summary>
    Private r As System.Management.Automation.Runspaces.Runspace
    Private ri As System.Management.Automation.RunspaceInvoke
    ''' <summary>
    ''' Shared output of runspace calls. GetPFs, GetCurrentRights, ClearRights, SetOwner, ClearOwner
    ''' and RestoreRights all overwrite it, so its contents do not survive from one of those calls
    ''' to the next.
    ''' </summary>
    Private results As Collections.ObjectModel.Collection(Of System.Management.Automation.PSObject)

    ''' <summary>
    ''' Property names written onto the hidden registration item by CreateRegistrationItem; the
    ''' content class value marks that item as a store event registration.
    ''' </summary>
    Private Const PROP_CONTENTCLASS As String = "urn:content-class:storeeventreg"
    Private Const PROP_EVENTMETHOD As String = "http://schemas.microsoft.com/exchange/events/EventMethod"
    Private Const PROP_SINKCLASS As String = "http://schemas.microsoft.com/exchange/events/SinkClass"
    Private Const PROP_PRIORITY As String = "http://schemas.microsoft.com/exchange/events/priority"
    Private Const PROP_MATCHSCOPE As String = "http://schemas.microsoft.com/exchange/events/MatchScope"
    Private Const PROP_CRITERIA As String = "http://schemas.microsoft.com/exchange/events/criteria"
    Private Const PROP_ENABLED As String = "http://schemas.microsoft.com/exchange/events/enabled"

    ''' <summary>
    ''' InitializeComponent must run first because it creates ListView3, which then gets its column
    ''' sorter.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        lvwColumnSorter3 = New ListViewColumnSorter
        ListView3.ListViewItemSorter = lvwColumnSorter3
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim adsSystemInfo As IADsADSystemInfo = New ADSystemInfo()
        Dim winNT As IADsWinNTSystemInfo = New WinNTSystemInfo()
        Dim strComputer As String
        Dim sUserName As New Object
        Dim sComputerName As New Object
        Dim iInstr As Integer
        ' With Resume Next, a failing step such as loading the snap-in does not stop the load.
        ' Later members like ri or strSearchRoot may then be left unset; a shell that fails to
        ' load is reported in the error box.
        On Error Resume Next
        Me.Show()
        Me.StatusStrip1.Update()
        sCU = Security.Principal.WindowsIdentity.GetCurrent.Name
        iInstr = InStrRev(sCU, "\")
        If iInstr > 0 Then
            sCU = Mid(sCU, iInstr + 1)
        End If
        ' The admin snap-in is added before the runspace opens, so the public folder and
        ' permission cmdlets used later can be resolved in it.
        rc = System.Management.Automation.Runspaces.RunspaceConfiguration.Create()
        info = rc.AddPSSnapIn("Microsoft.Exchange.Management.PowerShell.Admin", Me.snapEx)
        r = System.Management.Automation.Runspaces.RunspaceFactory.CreateRunspace(rc)
        r.Open()
        ri = New System.Management.Automation.RunspaceInvoke(r)
        ' One check after all the setup steps reports whatever Err holds at this point, so several
        ' failures above appear as a single entry.
        If Err.Number <> 0 Then txtErr.Text = "[" & Now & "] Form1_Load - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text

        blnBatchMode = False
        ' Command() returns the raw argument text. Any text of two or more characters that begins
        ' with -b or /b turns batch mode on, so /batch also qualifies.
        Dim strParam As String = Command()
        If strParam.Length > 1 Then
            If strParam.StartsWith("-b") Or strParam.StartsWith("/b") Then
                blnBatchMode = True
            End If
        End If
        Me.Text = "ChangeMessageClassPF setup (DEMO)"
        If blnBatchMode Then
            Me.Text = Me.Text & " - batch mode"
        End If
        DomainDNSName = adsSystemInfo.DomainDNSName
        ' The host is the first mailbox server's short name plus the DNS domain: srv and dom.local
        ' give srv.dom.local. If no server name comes back, the host becomes .dom.local.
        ComputerName = GetExchServerName() & "." & DomainDNSName
        AdmFolderURL = "https://" & ComputerName & "/exadmin/" & DomainDNSName & "/public folders/non_ipm_subtree"
        AdmFolderURL1 = "http://" & ComputerName & "/exadmin/" & DomainDNSName & "/public folders/non_ipm_subtree"
        FolderURL = "https://" & ComputerName & "/public"
        FolderURL1 = "http://" & ComputerName & "/public"
        winNT = Nothing
        adsSystemInfo = Nothing

        Dim startingPoint As DirectoryEntry
        ' RootDSE on the global catalog supplies the dnshostname from which strSearchRoot is
        ' built.
        startingPoint = New DirectoryEntry("GC://RootDSE")
        If Not startingPoint Is Nothing Then
            strComputer = startingPoint.Properties("dnshostname").Value.ToString()
            strSearchRoot = "GC://" & strComputer
            startingPoint.Dispose()
            startingPoint = Nothing
        End If

        cnn1.Provider = "ExOLEDB.DataSource"
        GroupBox1.Visible = True
        GroupBox6.Visible = True
        GroupBox3.Visible = True
        Command2.Visible = True
    End Sub

    ''' <summary>
    ''' This Sub handles closure event of the form
    ''' </summary>
    Private Sub InstAllForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Resume Next covers a load that failed before ri or r was created, in which case the
        ' calls below would throw.
        On Error Resume Next
        ri.Dispose()
        r.Close()
    End Sub


    ''' <summary>
    ''' Collects the assembly's file location, its names, the four version parts and the creation
    ''' and last-write times of its file under fixed keys. Dictionary.Add throws on a repeated key,
    ''' so each new entry needs its own key.
    ''' </summary>
    Public Function GetAssemblyInfoDictionary(ByVal selectedAssembly As System.Reflection.Assembly) As Dictionary(Of String, String)
        Dim assemblyInfoDictionary As New Dictionary(Of String, String)
        Dim sAssLocation As String = selectedAssembly.Location
        assemblyInfoDictionary.Add("AssemblyLocation", sAssLocation)
        'With the AssemblyName class we can find out some detailed information about the assembly
        Dim selectedAssemblyName As System.Reflection.AssemblyName = selectedAssembly.GetName()
        assemblyInfoDictionary.Add("AssemblyFullName", selectedAssemblyName.FullName)
        assemblyInfoDictionary.Add("AssemblyName", selectedAssemblyName.Name)
        assemblyInfoDictionary.Add("Version", selectedAssemblyName.Version.ToString)
        assemblyInfoDictionary.Add("Version.Major", selectedAssemblyName.Version.Major.ToString)
        assemblyInfoDictionary.Add("Version.Minor", selectedAssemblyName.Version.Minor.ToString)
        assemblyInfoDictionary.Add("Version.Build", selectedAssemblyName.Version.Build.ToString)
        assemblyInfoDictionary.Add("Version.Revision", selectedAssemblyName.Version.Revision.ToString)
        Dim dFileDate As Date
        dFileDate = System.IO.File.GetCreationTime(sAssLocation)
        assemblyInfoDictionary.Add("CreationTime", dFileDate.ToString())
        dFileDate = System.IO.File.GetLastWriteTime(sAssLocation)
        assemblyInfoDictionary.Add("LastWriteTime", dFileDate.ToString())

        Return assemblyInfoDictionary
    End Function

    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Runs only on the first activation. The flag is set before the slow steps, so an
        ' activation raised while they run, for example after a message box, does not start them
        ' again.
        If blnNotFirstTime = False Then
            ' StartAction and EndAction bracket the whole first refresh, so the status bar shows
            ' "please wait" until the rule list and the folder list are loaded.
            StartAction()
            blnNotFirstTime = True
            RefreshButtons()
            basSettings.RestoreSettings(ListView2)
            Me.Update()
            RefreshFolderList()
            EndAction()
        End If
    End Sub

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click
        On Error Resume Next
        Me.Close()
    End Sub
    Private Sub Command3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command3.Click
        On Error Resume Next
        ' Dismisses the error box and clears it, so the next action starts with an empty log.
        Command3.Visible = False
        txtErr.Text = ""
        txtErr.Visible = False
    End Sub

    ''' <summary>
    ''' Rebuilds ListView3 from Get-PublicFolder -Recurse. Each folder row is checked when its
    ''' registration item can be opened, and folders whose name contains TEST are shown in bold.
    ''' </summary>
    Sub GetPFs()
        Dim objLVitem As New ListViewItem
        Dim intRes As Integer
        On Error Resume Next
        Me.ToolStripProgressBar1.Value = 0
        Me.ListView3.Items.Clear()

        ' Sort state is put on column 0 in descending order before HandleColumnClick is given
        ' column 0, so the column handling starts from a known state.
        lvwColumnSorter3.SortColumn = 0
        lvwColumnSorter3.Order = SortOrder.Descending
        Dim i As Integer = 0
        basGlobals.HandleColumnClick(i, Me.lvwColumnSorter3, Me.ListView3)

        ' All public folders come back in one call, one PSObject per folder, and the progress bar
        ' is sized from that count.
        results = ri.Invoke("Get-PublicFolder -Recurse")

        Me.ToolStripProgressBar1.Minimum = 0
        Me.ToolStripProgressBar1.Maximum = results.Count
        For Each pf As System.Management.Automation.PSObject In results
            Me.ToolStripProgressBar1.Value = Me.ToolStripProgressBar1.Value + 1
            Dim strName As String
            Dim strParentPath As String
            Dim strURL As String
            strName = ""
            ' A folder object without a Name value falls back to the object's string form for the
            ' row name.
            If pf.Properties.Item("Name").Value Is Nothing Then
                strName = pf.ToString
            Else
                strName = pf.Properties.Item("Name").Value.ToString
            End If
            strParentPath = ""
            If Not pf.Properties.Item("ParentPath").Value Is Nothing Then
                strParentPath = pf.Properties.Item("ParentPath").Value.ToString.Trim
            End If
            ' A row needs both a name and a parent path. An object missing either is skipped,
            ' although it still moves the progress bar.
            If Not (String.IsNullOrEmpty(strName) Or String.IsNullOrEmpty(strParentPath)) Then
                ' A top-level folder has the parent \, so the row text is just its name. A nested
                ' folder drops the parent's leading backslash: parent \Sales and name EU give
                ' Sales\EU. subRegister later turns this row text back into URLs and folder
                ' identities.
                If strParentPath = "\" Then
                    strParentPath = strName
                Else
                    strParentPath = Mid(strParentPath, 2) & "\" & strName
                End If
                objLVitem = ListView3.Items.Add(strParentPath)
                objLVitem.SubItems.Add(strName)
                strURL = FolderURL & "\" & strParentPath
                intRes = CheckRegItemExists(strURL, "", "ChangeMessageClassPF.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False)
                If intRes < 1 Then
                    strURL = FolderURL1 & "\" & strParentPath
                    intRes = CheckRegItemExists(strURL, "", "ChangeMessageClassPF.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False)
                End If
                ' Checked mirrors whether the item exists. blnInteractive is False during this
                ' fill, so ListView3_ItemCheck does not treat the assignment as a user change.
                objLVitem.Checked = intRes > 0
                ' The match ignores case, so a folder named Test Orders is bold. Once the COM+
                ' object is installed, only bold rows can be checked.
                If InStr(1, strName, "TEST", vbTextCompare) > 0 Then
                    objLVitem.Font = New Font(objLVitem.Font, FontStyle.Bold)
                End If
            End If
        Next
        Me.ToolStripProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Gets short name of the Exchange server
    ''' </summary>
    Function GetExchServerName() As String
        ' Under Resume Next a failure anywhere, including ri being Nothing, leaves sReturn empty,
        ' so the caller gets "" instead of an exception.
        On Error Resume Next
        Dim sReturn As String = ""
        Dim results As Collections.ObjectModel.Collection(Of System.Management.Automation.PSObject) = Nothing
        ' Only the first server returned is used; when there are several mailbox servers, the
        ' others are ignored.
        results = ri.Invoke("Get-MailboxServer")
        If results.Count > 0 Then
            Dim sName As String = ""
            If Not results.Item(0).Properties.Item("Name") Is Nothing Then
                sName = results.Item(0).Properties.Item("Name").Value.ToString()
            End If
            If Not String.IsNullOrEmpty(sName) Then
                sReturn = sName
            End If
        End If
        Return sReturn
    End Function

    'Returns number of items found or 0 if the item was not found
    Function CheckRegItemExists(ByVal sParentUrl As String, ByVal SubFolderName As String, ByVal sName As String, ByVal Filter As String, ByVal ShowErrors As Boolean) As Integer
        Dim cn As New ADODB.Connection
        Dim rd As New ADODB.Record
        Dim str As String
        On Error GoTo L0
        CheckRegItemExists = -1

        str = sParentUrl
        cn.Provider = "ExOLEDB.DataSource"
        cn.Open(str, "", "", -1)
        If Len(SubFolderName) > 0 Then
            str = str & "/" & SubFolderName
        End If
        str = str & "/" & sName
        rd.Open(str, cn, ADODB.ConnectModeEnum.adModeRead, ADODB.RecordCreateOptionsEnum.adFailIfNotExists)

        CheckRegItemExists = 1
' Reached on success as well as through On Error GoTo, so this block is the shared cleanup. On the
' success path Err.Number is still 0, and the 1 set above stands.
L0:
        If Not rd Is Nothing Then
            If rd.State <> ADODB.ObjectStateEnum.adStateClosed Then rd.Close()
            rd = Nothing
        End If

        If Not cn Is Nothing Then
            If cn.State Then cn.Close()
            cn = Nothing
        End If
        If Err.Number <> 0 Then
            ' This one error code from the open is counted as not found and returns 0. Any other
            ' error gives -1, which is logged to txtErr only when ShowErrors is set.
            If Err.Number = -2147217895 Then
                Return 0
            End If
            CheckRegItemExists = -1
            If ShowErrors Then
                txtErr.Text = "[" & Now & "] " & str & " - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text
            End If
        End If
    End Function

    'Returns number of items found or 0 if the item was not found
    Function CheckItemExists(ByVal sParentUrl As String, ByVal SubFolderName As String, ByVal sName As String, ByVal Filter As String, ByVal ShowErrors As Boolean, ByVal cn As ADODB.Connection) As Integer
        Dim rs As New ADODB.Recordset
        Dim rd As New ADODB.Record
        Dim rd1 As New ADODB.Record
        Dim str As String
        Dim strSql As String

        ' Err is cleared first because the final check reads Err.Number and must not see an error
        ' left over from an earlier call.
        Err.Clear()
        On Error GoTo L0
        CheckItemExists = -1

        str = sParentUrl
        cn.ConnectionString = str
        cn.Open(str, "", "", -1)
        If Len(SubFolderName) > 0 Then
            str = str & "/" & SubFolderName
        End If
        rd.Open(str, cn, ADODB.ConnectModeEnum.adModeRead, ADODB.RecordCreateOptionsEnum.adFailIfNotExists)

        strSql = "select "
        strSql = strSql & " ""DAV:displayname"""
        strSql = strSql & " from scope ('shallow traversal of """ & str & """') "
        ' Single quotes in the name are doubled for the SQL literal, so the name Q'3 becomes
        ' 'Q''3'. Filter is appended verbatim after this condition, so it has to begin with AND or
        ' OR.
        strSql = strSql & " WHERE ""DAV:displayname"" = '" & Replace(sName, "'", "''") & "'"
        strSql = strSql & Filter
        rs.Open(strSql, cn)
        ' EOF right after the open means no row matched, which gives 0.
        If rs.EOF Then CheckItemExists = 0 Else CheckItemExists = 1
        If rs.State Then rs.Close()
        If rd.State <> ADODB.ObjectStateEnum.adStateClosed Then rd.Close()
L0:
        If cn.State Then cn.Close()

        rs = Nothing
        rd = Nothing
        If Err.Number <> 0 Then
            CheckItemExists = -1
            If ShowErrors Then
                txtErr.Text = "[" & Now & "] " & str & " - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text
            End If
        End If
    End Function

    Function CreateRegistrationItem(ByVal FolderURL As String, ByVal SubFolderName As String, _
                                    ByVal itemName As String, ByVal EventMethod As String, _
                                    ByVal SinkClass As String, ByVal MatchScope As String, _
                                    ByVal Criteria As String, ByVal Priority As String, Optional ByVal ShowErrors As Boolean = True) As String

        Dim cn As New ADODB.Connection
        Dim rd As New ADODB.Record
        Dim str As String

        CreateRegistrationItem = ""
        ' Err is cleared so the checks after L0 reflect only failures from this call.
        Err.Clear()
        On Error GoTo L0

        If cn Is Nothing Then Exit Function
        If rd Is Nothing Then Exit Function
        cn.Provider = "exoledb.datasource"

        str = FolderURL

        cn.ConnectionString = str
        cn.Open(str, "", "", -1)
        If Len(SubFolderName) > 0 Then
            str = str & "/" & SubFolderName
        End If
        cn.BeginTrans()
        ' adCreateOverwrite replaces an existing item of the same name, so registering a folder
        ' twice leaves a single item and does not fail.
        rd.Open(str & "/" & itemName, cn, ADODB.ConnectModeEnum.adModeReadWrite, ADODB.RecordCreateOptionsEnum.adCreateOverwrite, ADODB.RecordOpenOptionsEnum.adDelayFetchFields)

        With rd.Fields
            .Item("DAV:contentclass").Value = PROP_CONTENTCLASS
            .Item(PROP_EVENTMETHOD).Value = EventMethod
            .Item(PROP_SINKCLASS).Value = SinkClass
            .Item(PROP_MATCHSCOPE).Value = MatchScope
            .Item(PROP_CRITERIA).Value = Criteria
            .Item(PROP_PRIORITY).Value = Priority
            ' Marked hidden; the existence checks made by GetPFs and subRegister pass a filter
            ' that names DAV:ishidden = true.
            .Item("DAV:ishidden").Value = True
            .Update()
        End With
        ' A failure in Update, Close or CommitTrans jumps to L0, where the open transaction is
        ' rolled back.
        rd.Close()
        cn.CommitTrans()
L0:
        If rd.State <> ADODB.ObjectStateEnum.adStateClosed Then rd.Close()
        If cn.State Then
            ' A failure after BeginTrans leaves the transaction open: it is rolled back.
            If Err.Number <> 0 Then cn.RollbackTrans()
            cn.Close()
        End If
        ' The URL is returned only when no error occurred; any error below resets the result to
        ' "".
        If Err.Number = 0 Then
            CreateRegistrationItem = str & "/" & itemName
        End If
        rd = Nothing
        cn = Nothing
        If Err.Number <> 0 Then
            CreateRegistrationItem = ""
            If ShowErrors Then
                txtErr.Text = "[" & Now & "] " & FolderURL & " - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text
            End If
        End If

    End Function
    'Returns true if item was deleted
    Function RemoveItem(ByVal FolderURL As String, ByVal SubFolderName As String, _
                        ByVal itemName As String, Optional ByVal ShowErrors As Boolean = True) As Boolean
        Dim cn As New ADODB.Connection
        Dim rd As New ADODB.Record
        Dim str As String

        Err.Clear()
        RemoveItem = True
        On Error GoTo L0

        If cn Is Nothing Then Exit Function
        If rd Is Nothing Then Exit Function
        cn.Provider = "exoledb.datasource"

        str = FolderURL

        cn.ConnectionString = str
        ' ConnectionString is already set, so ADO uses it when Open is given an empty source.
        cn.Open("", "", "", -1)
        If Len(SubFolderName) > 0 Then
            str = str & "/" & SubFolderName
        End If
        rd.Open(str & "/" & itemName, cn, ADODB.ConnectModeEnum.adModeReadWrite, ADODB.RecordCreateOptionsEnum.adFailIfNotExists)
        rd.DeleteRecord(str & "/" & itemName)

L0:
        If rd.State <> ADODB.ObjectStateEnum.adStateClosed Then rd.Close()
        If cn.State Then cn.Close()
        rd = Nothing
        cn = Nothing
        If Err.Number <> 0 Then
            RemoveItem = False
            If ShowErrors Then
                txtErr.Text = "[" & Now & "] " & FolderURL & " - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & txtErr.Text
            End If
        End If
    End Function
    Sub FillIdentityField()
        On Error Resume Next
        Dim sRes As String = ""
        sRes = GetUserName()
        If Len(sRes) > 0 Then
            Dim sDom As String = ""
            sDom = GetDomainNetBIOSName()
            If Len(sDom) > 0 Then
                sRes = sDom & "\" & sRes
            End If
        End If
        txtIdent.Text = sRes
    End Sub

    'Returns short user name without domain name of the current user
    Private Function GetUserName() As String
        Return Environment.UserName
    End Function

    'Returns NETBIOS domain name of the domain the current user belongs to.
    Private Function GetDomainNetBIOSName() As String
        Return Environment.UserDomainName
    End Function


    Private Sub ToolStripStatusLabel2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel2.Click
        ' Starts the browser executable on the label's Tag, so Tag must hold a value before the
        ' label is clicked.
        System.Diagnostics.Process.Start("IEXPLORE.EXE", ToolStripStatusLabel2.Tag.ToString())
    End Sub
    ''' <summary>
    ''' Clamps the priority box after each key or mouse release. The leading 0 makes an empty box
    ''' parse as 0, and 0 is written back. 70000 becomes 65535, and values from 1 to 65535 stay as
    ''' typed, e.g. 007.
    ''' </summary>
    Private Sub HandlePriority()
        Dim lngValue As Long
        lngValue = CLng("0" & Trim(txtPriority.Text))
        If lngValue > 65535 Then
            txtPriority.Text = "65535"
        End If
        If lngValue < 1 Then
            txtPriority.Text = "0"
        End If

    End Sub
    Private Sub txtPriority_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPriority.KeyUp
        HandlePriority()
    End Sub
    Private Sub txtPriority_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPriority.MouseUp
        HandlePriority()
    End Sub
    ''' <summary>
    ''' The caption decides the action: Install adds the COM+ application with the typed priority,
    ''' and Uninstall removes it. RefreshButtons then reads the installed state again, and the error
    ''' box is shown only if some step added text to txtErr.
    ''' </summary>
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        StartAction()
        txtErr.Visible = False
        txtErr.Text = ""
        Command3.Visible = False
        If btnInstall.Text = "Install" Then
            AddComPlusApp("ChangeMessageClassPF", "", "", Trim(txtPriority.Text))
        Else
            RemoveComPlusApp("ChangeMessageClassPF")
        End If
        RefreshButtons()
        If txtErr.Text <> "" Then
            txtErr.Visible = True
            Command3.Visible = True
        Else
            txtErr.Visible = False
            Command3.Visible = False
        End If
        EndAction()
    End Sub


    ''' <summary>
    ''' Marks the status as pending by copying ToolStripStatusLabel2's colour into the indicator;
    ''' EndAction treats that colour as its cue to work out the status again.
    ''' </summary>
    Private Sub StartAction()
        Me.Cursor = Cursors.WaitCursor
        Me.ToolStripStatusLabel4.BackColor = Me.ToolStripStatusLabel2.BackColor
        Me.ToolStripStatusLabel3.Text = "Status: unknown.  Please wait..."
    End Sub

    Sub EndAction()
        ' AppStatus runs only while the indicator still has the colour StartAction copied into it,
        ' so a colour set by code in between is kept.
        If Me.ToolStripStatusLabel4.BackColor = Me.ToolStripStatusLabel2.BackColor Then
            AppStatus()
        End If
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Checks two conditions in order: the Install caption means the COM+ object is missing, and an
    ''' empty rule list means there are no rules. Only when neither holds is the status started and
    ''' green.
    ''' </summary>
    Sub AppStatus()
        If btnInstall.Text = "Install" Then
            Me.ToolStripStatusLabel3.Text = "Status: stopped. Reason: COM+ object is not installed."
            Me.ToolStripStatusLabel4.BackColor = Color.Red
        ElseIf Me.ListView2.Items.Count < 1 Then
            Me.ToolStripStatusLabel3.Text = "Status: stopped. Reason: no rules."
            Me.ToolStripStatusLabel4.BackColor = Color.Red
        Else
            Me.ToolStripStatusLabel3.Text = "Status: started"
            Me.ToolStripStatusLabel4.BackColor = Color.Green
        End If
    End Sub

    ''' <summary>
    ''' Puts the controls into one of three states. Not installed and the DLL missing from the
    ''' program folder: installation is disabled and an error is logged. Not installed with the DLL
    ''' present: the caption is Install. Installed: the caption is Uninstall. btnInstall_Click,
    ''' AppStatus, ListView3_ItemCheck and cmdCheckAll_Click read this caption as the install state.
    ''' </summary>
    Public Sub RefreshButtons()
        Dim sFile As String
        If CheckComPlusAppExists("ChangeMessageClassPF") = False Then
            ' Dir returns "" when no file matches the path, which selects the branch that disables
            ' installation.
            sFile = Dir(ThisApp.AppPath & "\ChangeMessageClassPF.dll")
            If sFile = "" Then
                btnInstall.Enabled = False
                Me.cmdCheckAll.Enabled = False
                txtErr.Text = "[" & Now & "] File " & ThisApp.AppPath & "\ChangeMessageClassPF.dll not found. COM+ object installation is impossible." & vbCrLf & vbCrLf & txtErr.Text
                txtIdent.Visible = False
                txtPwd.Visible = False
                Me.Label8.Text = "COM+ object ""ChangeMessageClassPF"" is not installed."
                txtPriority.Enabled = False
            Else
                ' While not installed, cmdCheckAll_Click never switches this caption to Check All,
                ' so the button can only clear rows in that state.
                Me.cmdCheckAll.Text = "Uncheck All"
                Me.cmdCheckAll.Enabled = True
                btnInstall.Text = "Install"
                txtIdent.Visible = False
                txtPwd.Visible = False
                Label3.Visible = False
                Label2.Visible = False
                Me.Label8.Text = "COM+ object ""ChangeMessageClassPF"" is not installed."
                txtPriority.Enabled = True
            End If
        Else
            Me.cmdCheckAll.Enabled = True
            btnInstall.Text = "Uninstall"
            Me.Label8.Text = "COM+ object ""ChangeMessageClassPF"" is installed."
            txtPriority.Enabled = False
        End If
    End Sub
    Private Sub ListView2_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListView2.BeforeLabelEdit
        ' Rule labels cannot be edited in place; changes go through the edit dialog.
        e.CancelEdit = True
    End Sub

    Private Sub ListView2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView2.Click
        btnEnable()
    End Sub

    ''' <summary>
    ''' The dialog is modal, so EndAction runs only after it closes.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        On Error Resume Next
        StartAction()
        With frmAddEdit
            .Text = "New Rule"
            ShowForm()
            EndAction()
        End With
    End Sub
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        On Error Resume Next
        ' With nothing selected, indexing throws. Under Resume Next, execution then moves into the
        ' Then branch, so the handler still exits.
        If ListView2.SelectedItems(0) Is Nothing Then
            Exit Sub
        End If
        blnRealClick = False
        StartAction()
        With frmAddEdit
            .Text = "Edit Rule"
            FillOutTheForm()
            ShowForm()
            EndAction()
        End With
        blnRealClick = True
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim MyStyle As MsgBoxStyle
        Dim MyRes As MsgBoxResult
        MyStyle = MsgBoxStyle.YesNo Or _
                  MsgBoxStyle.DefaultButton2 Or _
                  MsgBoxStyle.Question
        If ListView2.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        If ListView2.SelectedItems(0) Is Nothing Then
            Exit Sub
        End If
        MyRes = MsgBox("Are you sure you want to delete selected rule?", MyStyle, Me.Text)
        If MyRes <> MsgBoxResult.Yes Then
            Exit Sub
        End If
        StartAction()
        ' Order matters here. The row is removed first and the whole RuleSet1 section is deleted
        ' before SaveSettings runs, so the rules saved next come only from the list without that
        ' row. RestoreSettings then reloads the list.
        ListView2.Items.RemoveAt(ListView2.SelectedItems(0).Index)
        basIniFile.ProfileDeleteSection("ChangeMessageClassPF RuleSet1", ThisApp.AppPath & "\ChangeMessageClassPF.ini")
        basSettings.SaveSettings(ListView2)
        basSettings.RestoreSettings(ListView2)
        EndAction()
    End Sub

    Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click
        Dim MyRes As MsgBoxResult
        Dim MyStyle As MsgBoxStyle
        MyStyle = MsgBoxStyle.YesNo Or _
                  MsgBoxStyle.DefaultButton2 Or _
                  MsgBoxStyle.Question
        MyRes = MsgBox("Are you sure you want to delete all rules?", MyStyle, Me.Text)
        If MyRes <> MsgBoxResult.Yes Then
            Exit Sub
        End If
        StartAction()
        ' No rows are removed directly here; ListView2 is reloaded through RestoreSettings after
        ' the section has been deleted.
        basIniFile.ProfileDeleteSection("ChangeMessageClassPF RuleSet1", ThisApp.AppPath & "\ChangeMessageClassPF.ini")
        basSettings.RestoreSettings(ListView2)
        EndAction()
    End Sub

    ''' <summary>
    ''' Moves the selected row by swapping the text of each subitem with its neighbour, not by
    ''' moving ListViewItem objects. With the row at index 2 selected and moveUp True, rows 1 and 2
    ''' trade texts and row 1 is then selected. The top row cannot move up and the last row cannot
    ''' move down, and a row must be selected, or SelectedItems(0) throws.
    ''' </summary>
    Private Sub MoveListViewItem(ByRef lv As ListView, ByVal moveUp As Boolean)
        Dim lastindex As Integer
        Dim i As Integer
        Dim lastColText As String
        With lv
            lastindex = .SelectedItems(0).Index
            If moveUp = True Then
                If lastindex = 0 Then Exit Sub
                For i = 0 To .Items(lastindex).SubItems.Count - 1
                    lastColText = .Items(lastindex - 1).SubItems(i).Text
                    .Items(lastindex - 1).SubItems(i).Text = .Items(lastindex).SubItems(i).Text
                    .Items(lastindex).SubItems(i).Text = lastColText
                Next
                ' The new order is saved and reloaded before the moved row is selected and
                ' scrolled into view.
                basSettings.SaveSettings(lv)
                basSettings.RestoreSettings(lv)
                .Items(lastindex - 1).Selected = True
                .Items(lastindex - 1).EnsureVisible()
                .Refresh()
                .Focus()
            Else
                If lastindex = .Items.Count - 1 Then Exit Sub
                For i = 0 To .Items(lastindex).SubItems.Count - 1
                    lastColText = .Items(lastindex + 1).SubItems(i).Text
                    .Items(lastindex + 1).SubItems(i).Text = .Items(lastindex).SubItems(i).Text
                    .Items(lastindex).SubItems(i).Text = lastColText
                Next
                basSettings.SaveSettings(lv)
                basSettings.RestoreSettings(lv)
                .Items(lastindex + 1).Selected = True
                .Items(lastindex + 1).EnsureVisible()
                .Refresh()
                .Focus()
            End If
        End With
        btnEnable()
    End Sub
    Public Sub ShowForm()
        ' ShowDialog throws for a form that is already visible. Hiding it here keeps the modal call
        ' valid.
        frmAddEdit.Visible = False
        frmAddEdit.ShowDialog()
    End Sub

    ''' <summary>
    ''' Delete All needs at least one rule; Delete and Edit need a selected rule.
    ''' </summary>
    Public Sub btnEnable()
        Dim x As Long
        Dim selected As Long
        selected = 0
        x = 0
        On Error Resume Next
        With Me
            selected = .ListView2.SelectedItems.Count
            If .ListView2.Items.Count > 0 Then
                .cmdDeleteAll.Enabled = True
            Else
                .cmdDeleteAll.Enabled = False
            End If
            If selected > 0 Then
                x = .ListView2.SelectedItems.Item(0).Index
                .cmdDelete.Enabled = True
                .cmdEdit.Enabled = True
            Else
                x = -1
                .cmdDelete.Enabled = False
                .cmdEdit.Enabled = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' blnInteractive is False while GetPFs sets the check boxes, so those assignments are not
    ''' taken as user edits. Change is then disabled because every row's checked state now matches
    ''' what the server reported.
    ''' </summary>
    Private Sub RefreshFolderList()
        StartAction()
        blnInteractive = False
        GetPFs()
        blnInteractive = True
        If txtErr.Text <> "" Then
            txtErr.Visible = True
            Command3.Visible = True
        Else
            txtErr.Visible = False
            Command3.Visible = False
        End If
        btnChange.Enabled = False
        ' msg is a public field; any text in it is shown once, after the list has loaded.
        If msg <> "" Then
            MsgBox(msg, MsgBoxStyle.Exclamation, Me.Text)
        End If
        EndAction()
    End Sub
    Private Sub ListView3_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView3.ColumnClick
        basGlobals.HandleColumnClick(e.Column, Me.lvwColumnSorter3, Me.ListView3)
    End Sub

    ''' <summary>
    ''' The log is cleared first, because RefreshFolderList shows the error box whenever txtErr is
    ''' not empty after the refresh.
    ''' </summary>
    Private Sub cmdRefreshFolders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefreshFolders.Click
        txtErr.Text = ""
        txtErr.Visible = False
        Command3.Visible = False
        RefreshFolderList()

    End Sub

    ''' <summary>
    ''' Applies each pending row, shown in red, to the server. For each such row it reads and
    ''' removes the current user's own permission entry and grants Owner. It then creates the
    ''' registration item for a checked row or deletes it for an unchecked one, removes Owner and
    ''' adds the saved entry back. A row that succeeds turns black; a failed one stays red, so the
    ''' next run tries it again.
    ''' </summary>
    Sub subRegister()
        ' This local deliberately shadows the form-level results field. ClearRights, SetOwner,
        ' ClearOwner and RestoreRights all overwrite the field, so the rights saved from
        ' GetCurrentRights survive only because they are held here. Without this local, those
        ' calls would replace the saved rights.
        Dim results As Collections.ObjectModel.Collection(Of System.Management.Automation.PSObject)
        Dim res As Integer
        Dim i As Integer

        txtErr.Text = ""
        Dim strPFname As String
        Dim strTestFolderURL As String
        Dim strMatchScope As String = "SHALLOW"
        Dim blnItemDeleted As Boolean
        Dim RegUrl As String
        With ListView3.Items
            Me.ToolStripProgressBar1.Minimum = 0
            Me.ToolStripProgressBar1.Maximum = .Count
            For i = 0 To .Count - 1
                Me.ToolStripProgressBar1.Value = i + 1
                If ListView3.Items(i).ForeColor = Color.Red Then
                    strPFname = Trim(ListView3.Items(i).Text)
                    If strPFname <> "" Then
                        strTestFolderURL = FolderURL & "/" & strPFname
                        results = GetCurrentRights(strPFname)
                        If Not results Is Nothing Then
                            ClearRights(strPFname, results)
                        End If
                        ' Owner is granted after the existing entry is removed, and ClearOwner and
                        ' RestoreRights below undo these two steps in reverse order.
                        SetOwner(strPFname)
                        If ListView3.Items(i).Checked Then
                            RegUrl = ""
                            ' The https root is tried without logging; only the http retry reports
                            ' errors, so one failed row adds at most one message.
                            RegUrl = CreateRegistrationItem(strTestFolderURL, "", "ChangeMessageClassPF.reg", "onsyncsave", _
                                        "ChangeMessageClassPF.ChangeMessageClassPF.ChangeMessageClassPFCls", strMatchScope, " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, False)
                            If RegUrl = "" Then
                                strTestFolderURL = FolderURL1 & "/" & strPFname
                                RegUrl = CreateRegistrationItem(strTestFolderURL, "", "ChangeMessageClassPF.reg", "onsyncsave", _
                                            "ChangeMessageClassPF.ChangeMessageClassPF.ChangeMessageClassPFCls", strMatchScope, " WHERE ""DAV:ishidden"" = FALSE", txtPriority.Text, True)
                            End If
                            If Len(RegUrl) > 0 Then
                                ListView3.Items(i).ForeColor = Color.Black
                            ElseIf Len(txtErr.Text) > 0 Then
                                txtErr.Visible = True
                                Command3.Visible = True
                                ListView3.Items(i).Checked = False
                            End If
                        Else
                            blnItemDeleted = False
                            ' As for creation, the https attempt is silent and only the http retry
                            ' logs its error.
                            blnItemDeleted = RemoveItem(strTestFolderURL, "", "ChangeMessageClassPF.reg", False)
                            If Not blnItemDeleted Then
                                strTestFolderURL = FolderURL1 & "/" & strPFname
                                blnItemDeleted = RemoveItem(strTestFolderURL, "", "ChangeMessageClassPF.reg", True)
                            End If

                            If blnItemDeleted Then
                                ListView3.Items(i).ForeColor = Color.Black
                            Else
                                ' A failed delete may just mean the item was never there.
                                ' strTestFolderURL now holds the http URL, and a result of 0 there
                                ' counts the row as done; -1 or 1 leaves it red.
                                res = CheckRegItemExists(strTestFolderURL, "", "ChangeMessageClassPF.reg", " AND ""DAV:ishidden"" = true AND ""DAV:isfolder"" = false ", False)
                                If res = 0 Then
                                    ListView3.Items(i).ForeColor = Color.Black
                                ElseIf Len(txtErr.Text) > 0 Then
                                    txtErr.Visible = True
                                    Command3.Visible = True
                                End If
                            End If
                        End If
                        ClearOwner(strPFname)
                        If Not results Is Nothing Then
                            RestoreRights(strPFname, results)
                        End If
                    End If
                End If
            Next
        End With
        Me.ToolStripProgressBar1.Value = 0
        btnChange.Enabled = False
    End Sub

    ''' <summary>
    ''' Reads the current user's permission entry on one folder. It returns the whole collection
    ''' when the first entry has an AccessRights property, or Nothing otherwise, which tells
    ''' subRegister there is nothing to remove or restore. It has no error handler, so a failing
    ''' call raises to its caller.
    ''' </summary>
    Function GetCurrentRights(ByVal strPFname As String) As Collections.ObjectModel.Collection(Of System.Management.Automation.PSObject)
        Dim res As Collections.ObjectModel.Collection(Of System.Management.Automation.PSObject) = Nothing
        Dim cmd As New System.Management.Automation.Runspaces.Command("Get-PublicFolderClientPermission")
        Dim p As System.Management.Automation.Runspaces.Pipeline = Me.r.CreatePipeline()
        ' Parameters are passed as objects, so no quote in the folder or user name reaches the
        ' shell. The leading "\" roots the identity, so "Sales\EU" becomes "\Sales\EU".
        cmd.Parameters.Add(New System.Management.Automation.Runspaces.CommandParameter("Identity", "\" & strPFname))
        cmd.Parameters.Add(New System.Management.Automation.Runspaces.CommandParameter("User", sCU))
        p.Commands.Add(cmd)
        results = Nothing
        ' The form-level results field receives the output too, but only the returned reference is
        ' kept by subRegister.
        results = p.Invoke()
        If results.Count > 0 Then
            If Not results.Item(0).Properties.Item("AccessRights") Is Nothing Then
                res = results
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Removes the user's entry using exactly the AccessRights value captured by GetCurrentRights;
    ''' Confirm False stops the cmdlet from waiting at a prompt. Errors are passed over, so a failed
    ''' removal leaves the old entry in place.
    ''' </summary>
    Sub ClearRights(ByVal strPFname As String, ByVal res As Collections.ObjectModel.Collection(Of System.Management.Automation.PSObject))
        Dim cmd As New System.Management.Automation.Runspaces.Command("Remove-PublicFolderClientPermission")
        Dim cpIdentity As New System.Management.Automation.Runspaces.CommandParameter("Identity", "\" & strPFname)
        Dim cpUser As New System.Management.Automation.Runspaces.CommandParameter("User", sCU)
        ' res.Item(0) must exist; subRegister calls this only when GetCurrentRights returned a
        ' collection, and that happens only when the collection has at least one entry.
        Dim cpAccessRights As New System.Management.Automation.Runspaces.CommandParameter("AccessRights", res.Item(0).Properties.Item("AccessRights").Value)
        Dim cpConfirm As New System.Management.Automation.Runspaces.CommandParameter("Confirm", False)

        Dim p As System.Management.Automation.Runspaces.Pipeline
        On Error Resume Next
        p = Me.r.CreatePipeline()
        cmd.Parameters.Add(cpIdentity)
        cmd.Parameters.Add(cpUser)
        cmd.Parameters.Add(cpAccessRights)
        cmd.Parameters.Add(cpConfirm)
        p.Commands.Add(cmd)
        results = Nothing
        results = p.Invoke()
        cmd = Nothing
        cpIdentity = Nothing
        cpUser = Nothing
        cpAccessRights = Nothing
        cpConfirm = Nothing
        p = Nothing
    End Sub
    ''' <summary>
    ''' Grants Owner to the current user on the folder. Errors are passed over, so the registration
    ''' step that follows runs with whatever rights the user already has.
    ''' </summary>
    Sub SetOwner(ByVal strPFname As String)
        On Error Resume Next
        Dim cmd As New System.Management.Automation.Runspaces.Command("Add-PublicFolderClientPermission")
        Dim p As System.Management.Automation.Runspaces.Pipeline = Me.r.CreatePipeline()
        cmd.Parameters.Add(New System.Management.Automation.Runspaces.CommandParameter("Identity", "\" & strPFname))
        cmd.Parameters.Add(New System.Management.Automation.Runspaces.CommandParameter("User", sCU))
        cmd.Parameters.Add(New System.Management.Automation.Runspaces.CommandParameter("AccessRights", "Owner"))
        p.Commands.Add(cmd)
        results = Nothing
        results = p.Invoke()

    End Sub
    ''' <summary>
    ''' Removes the Owner grant added by SetOwner for the same user and folder, again with Confirm
    ''' False and errors passed over.
    ''' </summary>
    Sub ClearOwner(ByVal strPFname As String)
        Dim cmd As New System.Management.Automation.Runspaces.Command("Remove-PublicFolderClientPermission")
        Dim cpIdentity As New System.Management.Automation.Runspaces.CommandParameter("Identity", "\" & strPFname)
        Dim cpUser As New System.Management.Automation.Runspaces.CommandParameter("User", sCU)
        Dim cpAccessRights As New System.Management.Automation.Runspaces.CommandParameter("AccessRights", "Owner")
        Dim cpConfirm As New System.Management.Automation.Runspaces.CommandParameter("Confirm", False)

        Dim p As System.Management.Automation.Runspaces.Pipeline
        On Error Resume Next
        p = Me.r.CreatePipeline()
        cmd.Parameters.Add(cpIdentity)
        cmd.Parameters.Add(cpUser)
        cmd.Parameters.Add(cpAccessRights)
        cmd.Parameters.Add(cpConfirm)
        p.Commands.Add(cmd)
        results = Nothing
        results = p.Invoke()
        cmd = Nothing
        cpIdentity = Nothing
        cpUser = Nothing
        cpAccessRights = Nothing
        cpConfirm = Nothing
        p = Nothing
    End Sub

    ''' <summary>
    ''' Adds back the AccessRights value captured before ClearRights ran; unlike the removals, no
    ''' Confirm parameter is passed here.
    ''' </summary>
    Sub RestoreRights(ByVal strPFname As String, ByVal res As Collections.ObjectModel.Collection(Of System.Management.Automation.PSObject))
        On Error Resume Next
        Dim cmd As New System.Management.Automation.Runspaces.Command("Add-PublicFolderClientPermission")
        Dim cpIdentity As New System.Management.Automation.Runspaces.CommandParameter("Identity", "\" & strPFname)
        Dim cpUser As New System.Management.Automation.Runspaces.CommandParameter("User", sCU)
        Dim cpAccessRights As New System.Management.Automation.Runspaces.CommandParameter("AccessRights", res.Item(0).Properties.Item("AccessRights").Value)

        Dim p As System.Management.Automation.Runspaces.Pipeline
        p = Me.r.CreatePipeline()
        cmd.Parameters.Add(cpIdentity)
        cmd.Parameters.Add(cpUser)
        cmd.Parameters.Add(cpAccessRights)
        p.Commands.Add(cmd)
        results = p.Invoke()
        cmd = Nothing
        cpIdentity = Nothing
        cpUser = Nothing
        cpAccessRights = Nothing
        p = Nothing
    End Sub

    ''' <summary>
    ''' Decides whether a user's click may change a row. While blnInteractive is True, the handler
    ''' sets it False for its own duration, because setting li.Checked here raises ItemCheck again.
    ''' When not installed, a checked row can only be cleared and is marked pending, and checking is
    ''' refused. When installed, a click that would check a row not shown in bold is refused with a
    ''' message, and bold rows toggle and turn red.
    ''' </summary>
    Private Sub ListView3_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView3.ItemCheck
        Dim li As ListViewItem
        If blnInteractive = True Then
            blnInteractive = False
            li = ListView3.Items.Item(e.Index)
            If Not li Is Nothing Then
                If btnInstall.Text = "Install" Then
                    ' A checked row is cleared at once and marked red, so Change can delete its
                    ' registration even while the COM+ object is not installed.
                    If li.Checked = True Then
                        li.Checked = False
                        li.ForeColor = Color.Red
                        Me.btnChange.Enabled = True
                    End If
                    e.NewValue = CheckState.Unchecked
                    ' The reset is queued with BeginInvoke, so it runs after the click has
                    ' finished.
                    BeginInvoke(New Action(Of ListViewItem)(AddressOf UncheckRefused), li)
                ElseIf li.Font.Bold = False Then 'Mailbox is not enabled in this demo version 
                    If li.Checked = False Then
                        MsgBox("Sorry, only mailboxes shown in bold are enabled in this demo version." & vbCrLf & "See Readme.txt for detailed information.", MsgBoxStyle.Exclamation, Me.Text)
                    End If
                    e.NewValue = CheckState.Unchecked
                    BeginInvoke(New Action(Of ListViewItem)(AddressOf UncheckRefused), li)
                Else
                    ' li.Checked still holds the state before the click, so negating it gives the
                    ' state the click asked for, which is the same as e.NewValue.
                    li.Checked = (li.Checked = False)
                    li.ForeColor = Color.Red
                    Me.btnChange.Enabled = True
                End If
            End If
            blnInteractive = True
        End If
    End Sub

    ''' <summary>
    ''' Mono sets a clicked box after ItemCheck whatever e.NewValue says, so a refused check is put
    ''' back once the click is done. On .NET the box is unchecked already.
    ''' </summary>
    Private Sub UncheckRefused(ByVal li As ListViewItem)
        blnInteractive = False
        li.Checked = False
        blnInteractive = True
    End Sub

    ''' <summary>
    ''' subRegister is bracketed by StartAction and EndAction, so the status shows "please wait"
    ''' during the run and is worked out again afterwards.
    ''' </summary>
    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        StartAction()
        subRegister()
        EndAction()
    End Sub

    ''' <summary>
    ''' Sets every bold row to one state and marks each row it changes red; rows already in that
    ''' state and rows not in bold are left alone. blnInteractive is False throughout, so
    ''' ListView3_ItemCheck lets these assignments through.
    ''' </summary>
    Private Sub cmdCheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCheckAll.Click
        Dim i As Integer
        Dim blnNewState As Boolean
        blnInteractive = False
        ' The caption flips between Check All and Uncheck All. While not installed, the caption
        ' stays Uncheck All, so each press only clears bold rows.
        If Me.cmdCheckAll.Text = "Check All" Then
            blnNewState = True
            cmdCheckAll.Text = "Uncheck All"
        Else
            blnNewState = False
            If Me.btnInstall.Text = "Uninstall" Then
                cmdCheckAll.Text = "Check All"
            End If
        End If
        With ListView3.Items
            For i = 0 To .Count - 1
                If .Item(i).Font.Bold = True Then
                    If blnNewState = True Then
                        If .Item(i).Checked = False Then
                            .Item(i).ForeColor = Color.Red
                            Me.btnChange.Enabled = True
                            .Item(i).Checked = True
                        End If
                    Else
                        If .Item(i).Checked = True Then
                            .Item(i).ForeColor = Color.Red
                            Me.btnChange.Enabled = True
                            .Item(i).Checked = False
                        End If

                    End If
                End If
            Next
        End With
        blnInteractive = True
    End Sub

    ''' <summary>
    ''' Reloads ListView2 from the stored rules, bracketed by StartAction and EndAction so the
    ''' status is worked out from the reloaded list.
    ''' </summary>
    Private Sub cmdRefreshRules_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshRules.Click
        StartAction()
        basSettings.RestoreSettings(ListView2)
        EndAction()
    End Sub
End Class
