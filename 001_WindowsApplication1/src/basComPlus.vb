' Manages COM+ applications through the COM+ admin catalog: it checks whether an application
' exists, removes one, creates one with a Windows service and an optional constructor string, and
' restarts one. Each routine opens a fresh catalog and populates its "Applications" collection.
' Application names are matched case-insensitively, and components are matched by a case-sensitive
' "AppName." prefix. The check, remove and add routines jump to a shared cleanup label on error
' and prepend a timestamped message to InstAllForm.txtErr, so the newest error is on top; the
' restart routine ignores errors. The two public fields share the priority text box state with
' form code.
Option Explicit On 

Imports System.Management
Imports System.Management.Automation
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Server
Imports System.Security.Principal
Imports System.Security.Permissions
Imports System.Reflection
Imports System.DirectoryServices
Imports System.ComponentModel
Imports System.Net.Mail
Imports COMAdmin
Module basComPlus

    ''' <summary>
    ''' True only while CheckComPlusAppExists writes to txtPriority, so other code can tell that
    ''' write from a user edit.
    ''' </summary>
    Public blnTxtPriorityChange As Boolean
    ''' <summary>
    ''' Holds the txtPriority text as it was last set by CheckComPlusAppExists.
    ''' </summary>
    Public strLastTxtPriorityText As String

    ''' <summary>
    ''' Returns True when an application of that name exists, and as a side effect always sets
    ''' txtPriority, even after an error, because the cleanup code runs either way.
    ''' </summary>
    Function CheckComPlusAppExists(strAppName As String) As Boolean
        Dim objCat As COMAdminCatalog
        Dim objApps As COMAdminCatalogCollection
        Dim objApp As COMAdminCatalogObject
        Dim objAppName As String
        Dim objComps As COMAdminCatalogCollection
        Dim objComp As COMAdminCatalogObject
        Dim strAppPrty As String
        Dim strConstructorString As String = ""
        '
        On Error GoTo OooKill
        objCat = New COMAdminCatalogClass
        CheckComPlusAppExists = False
        objApps = objCat.GetCollection("Applications")
        objApps.Populate()
        Dim i As Integer
        For i = 0 To objApps.Count - 1
            objApp = objApps.Item(i)
            If Not objApp Is Nothing Then
                objAppName = objApp.Name.ToString
                If StrComp(objAppName, strAppName, vbTextCompare) = 0 Then
                    CheckComPlusAppExists = True
                    objCat.RefreshComponents()
                    ' Components are fetched as a child collection of Applications, keyed by the
                    ' application's ID in upper case.
                    objComps = objApps.GetCollection("Components", UCase(objApp.Value("ID").ToString))
                    objComps.Populate()
                    For Each objComp In objComps
                        ' Compares the first Len+1 characters with the name plus a dot,
                        ' case-sensitively: for "Foo", "Foo.Bar" matches but "foo.Bar" and
                        ' "FooX.Bar" do not. Only the first matching component is examined.
                        If StrComp(Mid(objComp.Name.ToString, 1, Len(strAppName) + 1), strAppName + ".", vbBinaryCompare) = 0 Then
                            ' If construction is disabled, any stored constructor string is
                            ' ignored and the value stays empty.
                            If Not CBool(objComp.Value("ConstructionEnabled")) Then
                                Exit For
                            End If
                            If Len(objComp.Value("ConstructorString").ToString + "") > 0 Then
                                strConstructorString = objComp.Value("ConstructorString").ToString
                            End If
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            End If
        Next
' Reached on normal completion and also on error, so the text box update and release below run in
' both cases.
OooKill:
        strAppPrty = Trim$(strConstructorString) + ""
        ' Fallback order: the constructor string, then the current text box value, then "65535"
        ' when both are empty.
        If strAppPrty = "" Then
            If InstAllForm.txtPriority.Text = "" Then
                strAppPrty = "65535"
            Else
                strAppPrty = InstAllForm.txtPriority.Text + ""
            End If
        End If
        blnTxtPriorityChange = True
        InstAllForm.txtPriority.Text = strAppPrty + ""
        strLastTxtPriorityText = InstAllForm.txtPriority.Text
        blnTxtPriorityChange = False
        objComp = Nothing
        objComps = Nothing
        objApp = Nothing
        objApps = Nothing
        objCat = Nothing
        '
        If Err.Number <> 0 Then
            With InstAllForm
                .txtErr.Text = "[" & Now & "] CheckComPlusAppExists - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & .txtErr.Text
            End With
        End If
    End Function

    ''' <summary>
    ''' Deletes the first application whose name matches case-insensitively and saves at once;
    ''' nothing changes when there is no match.
    ''' </summary>
    Sub RemoveComPlusApp(strAppName As String)
        Dim objCat As COMAdminCatalog
        Dim objApps As COMAdminCatalogCollection
        Dim objApp As COMAdminCatalogObject
        Dim i As Integer
        Dim strAppsName As String
        '
        On Error GoTo OooKill
        objCat = New COMAdminCatalogClass
        objApps = objCat.GetCollection("Applications")
        objApps.Populate()
        For i = 0 To objApps.Count - 1
            objApp = objApps.Item(i)
            If Not objApp Is Nothing Then
                strAppsName = objApp.Name.ToString
                objApp = Nothing
                If StrComp(strAppsName, strAppName, vbTextCompare) = 0 Then
                    ' Removal is by index, so the loop exits immediately because later indexes
                    ' would shift.
                    objApps.Remove(i)
                    objApps.SaveChanges()
                    Exit For
                End If
            End If
        Next
OooKill:
        objApp = Nothing
        objApps = Nothing
        objCat = Nothing
        '
        If Err.Number <> 0 Then
            With InstAllForm
                .txtErr.Text = "[" & Now & "] RemoveComPlusApp - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & .txtErr.Text
            End With
        End If
    End Sub

    ''' <summary>
    ''' Creates the application with access checks off, installs the DLL named after the application
    ''' from the working directory, and registers a demand-start service running as local system.
    ''' </summary>
    Sub AddComPlusApp(strAppName As String, Ident As String, Pwd As String, ConstructorString As String)
        Dim objCat As COMAdminCatalog
        Dim objApps As COMAdminCatalogCollection
        Dim objApp As COMAdminCatalogObject
        Dim objComp As COMAdminCatalogObject
        Dim objComps As COMAdminCatalogCollection
        '
        On Error GoTo OooKill
        objCat = New COMAdminCatalogClass
        objApps = objCat.GetCollection("Applications")
        objApps.Populate()
        objApp = objApps.Add
        With objApp
            .Value("Name") = strAppName
            .Value("ApplicationAccessChecksEnabled") = False
        End With
        objApps.SaveChanges()
        ' SaveChanges must come first so the new application exists before the component is
        ' installed into it.
        objCat.InstallComponent(strAppName, strAppName + ".dll", "", "")
        objCat.RefreshComponents()
        objCat.CreateServiceForApplication(strAppName, strAppName, "SERVICE_DEMAND_START", "SERVICE_ERROR_NORMAL", "", ".\localsystem", "", False)
        '
        If ConstructorString <> "" Then
            objComps = objApps.GetCollection("Components", UCase(objApp.Value("ID").ToString))
            objComps.Populate()
            For Each objComp In objComps
                If StrComp(Mid(objComp.Name.ToString, 1, Len(strAppName) + 1), strAppName + ".", vbBinaryCompare) = 0 Then
                    objComp.Value("ConstructionEnabled") = True
                    objComp.Value("ConstructorString") = ConstructorString
                    objComps.SaveChanges()
                    Exit For
                End If
            Next
        End If
OooKill:
        objComp = Nothing
        objComps = Nothing
        objApp = Nothing
        objApps = Nothing
        objCat = Nothing
        '
        If Err.Number <> 0 Then
            With InstAllForm
                .txtErr.Text = "[" & Now & "] AddComPlusApp - ERROR: " & Err.Number & " " & Err.Description & vbCrLf & vbCrLf & .txtErr.Text
            End With
        End If
    End Sub

    ''' <summary>
    ''' Shuts down and then starts a matching application; any error is skipped silently and nothing
    ''' is logged.
    ''' </summary>
    Sub RestartComPlusApp(strAppName As String)
        Dim objCat As COMAdminCatalog
        Dim objApps As COMAdminCatalogCollection
        Dim objApp As COMAdminCatalogObject
        Dim i As Integer
        Dim strThisAppName As String
        '
        On Error Resume Next
        objCat = New COMAdminCatalogClass
        objApps = objCat.GetCollection("Applications")
        objApps.Populate()
        For i = 0 To objApps.Count - 1
            objApp = objApps.Item(i)
            If Not objApp Is Nothing Then
                strThisAppName = objApp.Name.ToString
                If StrComp(strThisAppName, strAppName, vbTextCompare) = 0 Then
                    objCat.ShutdownApplication(strAppName)
                    objCat.StartApplication(strAppName)
                    Exit For
                End If
            End If
        Next
        objApp = Nothing
        objApps = Nothing
        objCat = Nothing
    End Sub

End Module
