' Handles synchronous store save events for items in a public folder, and deletes or rewrites
' items based on their 0x001A001E property, using numbered rules read from an INI file. OnSyncSave
' checks three things before acting: the item sits directly in the folder the event is registered
' on, the folder name contains "test", and the flag bits allow it. It then calls RestoreSettings,
' which refills the shared public fields with parallel rule arrays. The first rule whose source
' matches either deletes the item or reopens it by URL and writes the target value.
Imports System.EnterpriseServices
Imports System.Reflection
Imports Interop
Imports Interop.adodb


Namespace ChangeMessageClassPF
<ComClass()> Public Class ChangeMessageClassPFCls
    Inherits ServicedComponent
    Implements exoledb.IExStoreSyncEvents


    ''' <summary>
    ''' Each rule's target, source and action are first gathered as tab-joined strings and then
    ''' split into these arrays, so one index names one rule across all three.
    ''' </summary>
    Public strTarget As String
    Public strTargetArr() As String
    Public strSource As String
    Public strSourceArr() As String
    ''' <summary>
    ''' Highest index OnSyncSave may read; RestoreSettings clamps it to the shorter of the target
    ''' and source arrays.
    ''' </summary>
    Public intUbound As Integer
    Public strAction As String
    Public strActionArr() As String
    Public Const strAppName As String = "ChangeMessageClassPF"


    Public Sub OnSyncSave(ByVal pEventInfo As exoledb.IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer) Implements exoledb.IExStoreSyncEvents.OnSyncSave
        Dim recNewItem As New Record
        Dim i As Integer
        Dim y As Integer
        Dim evtReg As exoledb.IExStoreEventRegistrationURL

        ' Any runtime error continues at the next statement, so a failed property read, open or
        ' delete does not end the handler with an exception.
        On Error Resume Next

        Dim pEvtinfo As exoledb.IExStoreDispEventInfo = pEventInfo
        Dim rec As Record
        Dim strTmp As String
        Dim sFolderName As String
        rec = pEvtinfo.EventRecord()
        evtReg = CType(pEventInfo, exoledb.IExStoreEventRegistrationURL)

        ' Dropping the last path segment of the registration URL gives its folder, e.g.
        ' .../Public/test/evt1 becomes .../Public/test; only items whose parent URL matches that
        ' folder, ignoring case, are handled.
        strTmp = evtReg.EventRegistrationURL
        i = InStrRev(strTmp, "/")
        If (i > 0) Then
            strTmp = Left(strTmp, i - 1) + ""
        End If
        If (StrComp(strTmp, rec.ParentURL, CompareMethod.Text) = 0) Then

            ' The folder name is the text after the last slash of the parent URL, so
            ' .../Public/test gives test.
            i = InStrRev(rec.ParentURL, "/")
            sFolderName = ""
            If (i > 0) Then
                sFolderName = (Trim(Mid(rec.ParentURL, i + 1)) + "")
            End If

            ' Work proceeds only when bit 16777216 or bit 33554432 is set, bit 8 is set and bit 2
            ' is clear; the first of the two high bits later gates deletion and the second gates
            ' conversion.
            If ((lFlags And 16777216) > 0 Or (lFlags And 33554432) > 0) Then
                If ((lFlags And 8) > 0) Then
                    If ((lFlags And 2) = 0) Then

                        Dim rRecord As Record
                        Dim strTmpMsgCl As String

                        rRecord = rec
                        If (Len(sFolderName) > 0) Then
                            If (InStr(1, sFolderName, "test", CompareMethod.Text) > 0) Then ' if the folder name contains "test"
                                ' Settings are reloaded from the INI file on every qualifying
                                ' save, so edits to the file apply from the next event.
                                RestoreSettings()
                                For y = LBound(strSourceArr) To intUbound
                                    strSource = strSourceArr(y)
                                    strAction = strActionArr(y)
                                    strTarget = strTargetArr(y)
                                    ' Rules with an empty target or source are skipped, including
                                    ' the empty element left by the trailing tab, so a Delete rule
                                    ' still needs a target value to run.
                                    If (strTarget <> "") Then
                                        If (strSource <> "") Then
                                            strTmpMsgCl = ""
                                            strTmpMsgCl = Trim((rRecord.Fields.Item("http://schemas.microsoft.com/mapi/proptag/0x001A001E").Value()).ToString)
                                            If (Len(strTmpMsgCl) > 0) Then
                                                ' Source and action compare without case; the first
                                                ' matching rule with a Delete or convert to action
                                                ' ends the loop even when its flag bit is not set,
                                                ' while any other action lets later rules be tried.
                                                If (StrComp(strTmpMsgCl, strSource, CompareMethod.Text) = 0) Then
                                                    If (StrComp(strAction, "Delete", CompareMethod.Text) = 0) Then
                                                        If ((lFlags And 16777216) > 0) Then
                                                            rRecord.DeleteRecord()
                                                        End If
                                                        Exit For
                                                    ElseIf (StrComp(strAction, "convert to", CompareMethod.Text) = 0) Then
                                                        If ((lFlags And 33554432) > 0) Then
                                                            ' The event record is closed and the item reopened
                                                            ' read-write by its URL, failing if it no longer
                                                            ' exists; Fields.Update then stores the target, so a
                                                            ' rule with source A and target B turns A into B.
                                                            rRecord.Close()
                                                            recNewItem.Open(bstrURLItem, Missing.Value, ConnectModeEnum.adModeReadWrite, RecordCreateOptionsEnum.adFailIfNotExists, RecordOpenOptionsEnum.adOpenRecordUnspecified)
                                                            recNewItem.Fields.Item("http://schemas.microsoft.com/mapi/proptag/0x001A001E").Value = strTarget
                                                            recNewItem.Fields.Update()
                                                            recNewItem.Close()
                                                        End If
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        rRecord = Nothing
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub RestoreSettings()
        ' The INI file is read from the folder ThisApp reports for the executing assembly.
        basIniFile.sIniFile = ThisApp.AppPath + "\ChangeMessageClassPF.ini"
        Dim i As Integer
        Dim sBuf As String
        Dim sSource As String
        Dim sTarget As String
        Dim sAction As String
        Dim sSection As String

        sSection = "ChangeMessageClassPF RuleSet1"
        strTarget = ""
        strSource = ""
        strAction = ""

        ' Keys are numbered from 1, e.g. OrigMsgClass1, Action1 and TargetMsgClass1; reading stops
        ' at the first number whose three keys are all empty, so a gap ends the rule list.
        For i = 1 To 32767
            sBuf = "OrigMsgClass" & i
            sSource = basIniFile.ProfileGetItem(sSection, sBuf, "", basIniFile.sIniFile)
            sBuf = "Action" & i
            sAction = basIniFile.ProfileGetItem(sSection, sBuf, "", basIniFile.sIniFile)
            sBuf = "TargetMsgClass" & i
            sTarget = basIniFile.ProfileGetItem(sSection, sBuf, "", basIniFile.sIniFile)
            If ((Len(sSource) < 1) And (Len(sAction) < 1) And (Len(sTarget) < 1)) Then
                Exit For
            End If
            ' Every value gets a trailing tab even when empty, keeping the three strings aligned;
            ' two rules split into three elements, the last one empty.
            strSource = strSource + sSource + vbTab
            strAction = strAction + sAction + vbTab
            strTarget = strTarget + sTarget + vbTab
        Next i
        strTargetArr = Split(strTarget, vbTab)
        intUbound = UBound(strTargetArr)
        strSourceArr = Split(strSource, vbTab)
        strActionArr = Split(strAction, vbTab)
        ' The action array is built in step with the other two, so it has the same length and is
        ' not checked here.
        If (intUbound > UBound(strSourceArr)) Then intUbound = UBound(strSourceArr)
    End Sub

    Public Sub OnSyncDelete(ByVal pEventInfo As exoledb.IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer) Implements exoledb.IExStoreSyncEvents.OnSyncDelete

    End Sub
End Class
End Namespace
