' A contract for anything that exposes a read-only Name string.
Option Strict On
Option Explicit On 

Public Interface ISystemIdentifier
     ReadOnly Property Name() As String
End Interface
