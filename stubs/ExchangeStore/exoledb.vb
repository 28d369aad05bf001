' Stand-in for the Exchange store's event interfaces (Interop.exoledb), with the members that the
' event sink uses. The host example in stubs/ExchangeHost calls a sink through them.
Namespace Interop.exoledb

    Public Interface IExStoreEventInfo
    End Interface

    Public Interface IExStoreDispEventInfo
        ''' <summary>The item being saved, an Interop.adodb.Record.</summary>
        ReadOnly Property EventRecord() As Object
    End Interface

    Public Interface IExStoreEventRegistrationURL
        ReadOnly Property EventRegistrationURL() As String
    End Interface

    Public Interface IExStoreSyncEvents
        Sub OnSyncSave(ByVal pEventInfo As IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer)
        Sub OnSyncDelete(ByVal pEventInfo As IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer)
    End Interface

End Namespace
