' Stand-in for the Exchange management snap-in's cmdlets that the setup program runs, served from
' the Exchange store stand-in's folder (EXCHANGE_STORE): each directory a public folder, and the
' client permissions of a folder kept in its file ".permissions", a line each: user, tab, rights.
' As with the cmdlets, a folder or a permission entry that isn't there is a non-terminating error:
' the command writes no output and doesn't throw.
Imports System.Collections.ObjectModel
Imports System.IO

Namespace System.Management.Automation

    Friend Module ExchangeShell

        Public Function Run(ByVal command As Runspaces.Command) As Collection(Of PSObject)
            Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each p As Runspaces.CommandParameter In command.Parameters
                args(p.Name) = p.Value
            Next
            Dim root As String = Environment.GetEnvironmentVariable("EXCHANGE_STORE")
            Dim results As New Collection(Of PSObject)
            Select Case command.CommandText.ToLowerInvariant()
                Case "get-mailboxserver"
                    ' Only the local machine is returned, unlike Exchange, which lists the
                    ' organization's mailbox servers.
                    results.Add(Make("Name", Environment.MachineName))
                Case "get-publicfolder"
                    Dim depth As SearchOption = If(args.ContainsKey("Recurse"), SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
                    ' The root folder itself is never returned, unlike Get-PublicFolder, which
                    ' gives the root with no parameters and includes it with -Recurse.
                    For Each folder As String In Directory.GetDirectories(root, "*", depth)
                        Dim identity As String = "\" & folder.Substring(root.Length).Trim("/"c).Replace("/"c, "\"c)
                        results.Add(Make("Name", Path.GetFileName(folder), "ParentPath", identity.Substring(0, Math.Max(1, identity.LastIndexOf("\"c))), "Identity", identity))
                    Next
                Case "get-publicfolderclientpermission"
                    Dim folder As String = FolderOf(root, args("Identity"))
                    If folder Is Nothing Then Exit Select
                    For Each entry As KeyValuePair(Of String, String) In ReadPermissions(folder)
                        If Not args.ContainsKey("User") OrElse String.Compare(entry.Key, CStr(args("User")), True) = 0 Then
                            ' AccessRights comes back as one string of rights joined by commas,
                            ' where Exchange gives a collection of rights.
                            results.Add(Make("Identity", args("Identity"), "User", entry.Key, "AccessRights", entry.Value))
                        End If
                    Next
                Case "add-publicfolderclientpermission", "remove-publicfolderclientpermission"
                    Dim folder As String = FolderOf(root, args("Identity"))
                    If folder Is Nothing Then Exit Select
                    Dim entries As Dictionary(Of String, String) = ReadPermissions(folder)
                    Dim user As String = CStr(args("User"))
                    Dim adding As Boolean = command.CommandText.StartsWith("Add", StringComparison.OrdinalIgnoreCase)
                    Dim rights As New List(Of String)
                    If entries.ContainsKey(user) Then
                        rights.AddRange(Split(entries(user), ", "))
                    ElseIf Not adding Then
                        Exit Select
                    End If
                    For Each right As String In CStr(args("AccessRights")).Split(","c)
                        rights.RemoveAll(Function(r) String.Compare(r, right.Trim(), True) = 0)
                        If adding Then rights.Add(right.Trim())
                    Next
                    entries.Remove(user)
                    If rights.Count > 0 Then
                        entries(user) = String.Join(", ", rights)
                        results.Add(Make("Identity", args("Identity"), "User", user, "AccessRights", entries(user)))
                    End If
                    File.WriteAllLines(Path.Combine(folder, ".permissions"), entries.Select(Function(e) e.Key & vbTab & e.Value))
                Case Else
                    ' PowerShell throws a CommandNotFoundException for an unknown command; this
                    ' stub throws an InvalidOperationException instead.
                    Throw New InvalidOperationException("The term '" & command.CommandText & "' is not recognized as a cmdlet.")
            End Select
            Return results
        End Function

        Private Function Make(ByVal ParamArray namesAndValues() As Object) As PSObject
            Dim result As New PSObject
            For i As Integer = 0 To namesAndValues.Length - 1 Step 2
                result.Properties.Add(CStr(namesAndValues(i)), namesAndValues(i + 1))
            Next
            Return result
        End Function

        ''' <summary>The directory of the folder that an identity such as \Sales\EU names, or Nothing.</summary>
        Private Function FolderOf(ByVal root As String, ByVal identity As Object) As String
            Dim folder As String = Path.Combine(root, CStr(identity).Trim("\"c).Replace("\"c, "/"c))
            Return If(Directory.Exists(folder), folder, Nothing)
        End Function

        Private Function ReadPermissions(ByVal folder As String) As Dictionary(Of String, String)
            Dim entries As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim file As String = Path.Combine(folder, ".permissions")
            If System.IO.File.Exists(file) Then
                For Each line As String In System.IO.File.ReadAllLines(file)
                    Dim tab As Integer = line.IndexOf(vbTab)
                    If tab > 0 Then entries(line.Substring(0, tab)) = line.Substring(tab + 1)
                Next
            End If
            Return entries
        End Function

    End Module

End Namespace
