''' <summary>The event sink's job, run by the Exchange host example from the program's folder.</summary>
Public Class SinkTests
    ''' <summary>
    ''' The sink's class name, which must match what the setup program writes into the registration
    ''' item.
    ''' </summary>
    Private Const SinkClass As String = "ChangeMessageClassPF.ChangeMessageClassPF.ChangeMessageClassPFCls"

    ''' <summary>Registers the sink on the folder as the setup program's Change does.</summary>
    Private Shared Sub Register(ByVal folder As String)
        Using form As New InstAllForm
            ' Calls the form's CreateRegistrationItem without showing the form. It registers
            ' onsyncsave with SHALLOW scope, a condition that skips hidden items and priority 1; a
            ' non-empty result counts as success.
            Assert.NotEqual("", form.CreateRegistrationItem("https://server/public/" & folder, "", RegItem, "onsyncsave", SinkClass, "SHALLOW", " WHERE ""DAV:ishidden"" = FALSE", "1", False))
        End Using
    End Sub

    ''' <summary>Delivers a message into the folder and returns what the host saw afterwards.</summary>
    Private Shared Function Deliver(ByVal folder As String, ByVal messageClass As String) As String
        ' The folder is quoted because its name may contain spaces; the message class follows it.
        Dim host As Process = StartProgram("ExchangeHost.exe """ & folder & """ " & messageClass)
        Dim output As String = host.StandardOutput.ReadToEnd()
        host.WaitForExit()
        ' Only the last output line counts: the item's state after the sink ran.
        Return output.Trim().Split(ChrW(10)).Last()
    End Function

    <Fact>
    Public Sub Job16_FirstMatchingRuleConvertsOrDeletesTheDeliveredItem()
        NewStore("TEST Items")
        ' Rule 1 is lower case, and rule 3 matches IPM.Post too. The result IPM.Note shows that
        ' matching ignores case and the first match wins.
        WriteRules("OrigMsgClass1=ipm.post", "Action1=convert to", "TargetMsgClass1=IPM.Note",
                   "OrigMsgClass2=Report.IPM.Note.DR", "Action2=delete", "TargetMsgClass2=<NULL>",
                   "OrigMsgClass3=IPM.Post", "Action3=convert to", "TargetMsgClass3=IPM.Task")
        Register("TEST Items")
        Assert.Equal("message class: IPM.Note", Deliver("TEST Items", "IPM.Post"))
        Assert.Equal("the item was deleted", Deliver("TEST Items", "Report.IPM.Note.DR"))
    End Sub

    <Fact>
    Public Sub ItemsOfOtherFoldersOrWithoutARuleAreLeftAlone()
        NewStore("Sales", "Sales\TEST EU")
        WriteRules("OrigMsgClass1=IPM.Post", "Action1=convert to", "TargetMsgClass1=IPM.Note")
        Register("Sales")
        Register("Sales\TEST EU")
        ' Sales is registered but is not a TEST folder, so its item keeps its class. In Sales\TEST
        ' EU, an item with no matching rule is left alone while IPM.Post is converted.
        Assert.Equal("message class: IPM.Post", Deliver("Sales", "IPM.Post"))
        Assert.Equal("message class: IPM.Appointment", Deliver("Sales\TEST EU", "IPM.Appointment"))
        Assert.Equal("message class: IPM.Note", Deliver("Sales\TEST EU", "IPM.Post"))
    End Sub
End Class
