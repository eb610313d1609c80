' Stand-in for the Windows firewall type library (a host part): only the types and members that
' the connector's CheckFirewallProgram calls. Nothing implements them here.
Public Interface INetFwPolicy2
    ReadOnly Property Rules As INetFwRules
End Interface

Public Interface INetFwRules
    Inherits System.Collections.IEnumerable
End Interface

Public Interface INetFwRule
    ReadOnly Property ApplicationName As String
End Interface

Public Interface INetFwMgr
    ReadOnly Property LocalPolicy As INetFwPolicy
End Interface

Public Interface INetFwPolicy
    ReadOnly Property CurrentProfile As INetFwProfile
End Interface

Public Interface INetFwProfile
    ReadOnly Property AuthorizedApplications As INetFwAuthorizedApplications
End Interface

Public Interface INetFwAuthorizedApplications
    Function Item(ByVal imageFileName As String) As INetFwAuthorizedApplication
End Interface

Public Interface INetFwAuthorizedApplication
End Interface
