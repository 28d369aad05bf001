' Stand-in for the Exchange server's part in store events: delivers a message of the given class
' into the given public folder of the store (EXCHANGE_STORE), then calls each sink registered on
' that folder for onsyncsave, at the begin phase and, if the item is still there, at the commit
' phase, and prints the item's message class afterwards. Run it from the setup program's folder.
'   mono ExchangeHost.exe <folder, e.g. "TEST Items" or Sales\TEST> <message class>
Imports System.IO
Imports Interop.adodb
Imports Interop.exoledb

Module ExchangeHost
    Private Const MessageClass As String = "http://schemas.microsoft.com/mapi/proptag/0x001A001E"
    Private Const EVT_NEW_ITEM As Integer = 1
    Private Const EVT_IS_DELIVERED As Integer = 8
    Private Const EVT_SYNC_BEGIN As Integer = 16777216
    Private Const EVT_SYNC_COMMITTED As Integer = 33554432

    Private Class EventInfo
        Implements IExStoreEventInfo, IExStoreDispEventInfo, IExStoreEventRegistrationURL
        Public Item As Record
        Public RegistrationURL As String

        Public ReadOnly Property EventRecord() As Object Implements IExStoreDispEventInfo.EventRecord
            Get
                Return Item
            End Get
        End Property

        Public ReadOnly Property EventRegistrationURL() As String Implements IExStoreEventRegistrationURL.EventRegistrationURL
            Get
                Return RegistrationURL
            End Get
        End Property
    End Class

    Private Function OpenItem(ByVal url As String) As Record
        Dim rec As New Record
        rec.Open(url, Nothing, ConnectModeEnum.adModeReadWrite)
        Return rec
    End Function

    Function Main(ByVal args() As String) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: ExchangeHost <public folder> <message class>")
            Return 2
        End If
        Dim folderURL As String = "http://" & Environment.MachineName & "/public/" & args(0).Replace("\"c, "/"c)
        Dim itemURL As String = folderURL & "/" & Guid.NewGuid().ToString("N") & ".eml"
        Dim item As New Record
        item.Open(itemURL, Nothing, ConnectModeEnum.adModeReadWrite, RecordCreateOptionsEnum.adCreateOverwrite)
        item.Fields("DAV:contentclass").Value = "urn:content-classes:message"
        item.Fields(MessageClass).Value = args(1)
        item.Fields.Update()
        Console.WriteLine("delivered " & itemURL)

        ' The registrations are gathered first, as a sink may delete the delivered item.
        Dim folder As String = Path.Combine(Environment.GetEnvironmentVariable("EXCHANGE_STORE"), args(0).Replace("\"c, "/"c))
        Dim sinkClasses As New Dictionary(Of String, String)
        For Each file As String In Directory.GetFiles(folder)
            Dim regURL As String = folderURL & "/" & Path.GetFileName(file)
            Dim reg As Record = OpenItem(regURL)
            If CStr(reg.Fields("DAV:contentclass").Value) = "urn:content-class:storeeventreg" AndAlso _
               Array.IndexOf(LCase(CStr(reg.Fields("http://schemas.microsoft.com/exchange/events/EventMethod").Value)).Split(";"c), "onsyncsave") >= 0 Then
                sinkClasses(regURL) = CStr(reg.Fields("http://schemas.microsoft.com/exchange/events/SinkClass").Value)
            End If
        Next
        Dim itemFile As String = Path.Combine(folder, Path.GetFileName(itemURL))
        For Each phase As Integer In New Integer() {EVT_SYNC_BEGIN, EVT_SYNC_COMMITTED}
            For Each registration As KeyValuePair(Of String, String) In sinkClasses
                If Not System.IO.File.Exists(itemFile) Then Exit For
                Dim sink As IExStoreSyncEvents = CreateObject(registration.Value)
                sink.OnSyncSave(New EventInfo With {.Item = OpenItem(itemURL), .RegistrationURL = registration.Key}, itemURL, phase Or EVT_IS_DELIVERED Or EVT_NEW_ITEM)
            Next
        Next

        If System.IO.File.Exists(itemFile) Then
            Console.WriteLine("message class: " & CStr(OpenItem(itemURL).Fields(MessageClass).Value))
        Else
            Console.WriteLine("the item was deleted")
        End If
        Return 0
    End Function
End Module
