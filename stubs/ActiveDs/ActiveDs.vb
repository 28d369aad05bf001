' Stand-in for Active Directory's system information objects (ActiveDs), with the members that the
' setup program reads: the domain's DNS name comes from USERDNSDOMAIN, as Windows sets it.
Public Interface IADsADSystemInfo
    ReadOnly Property DomainDNSName() As String
End Interface

Public Class ADSystemInfo
    Implements IADsADSystemInfo

    Public ReadOnly Property DomainDNSName() As String Implements IADsADSystemInfo.DomainDNSName
        Get
            Return If(Environment.GetEnvironmentVariable("USERDNSDOMAIN"), "")
        End Get
    End Property
End Class

Public Interface IADsWinNTSystemInfo
End Interface

Public Class WinNTSystemInfo
    Implements IADsWinNTSystemInfo
End Class
