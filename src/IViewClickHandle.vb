' Receives an ID string so the implementer can act on it.
Imports System
Public Interface IViewClickHandle
    Sub DoHandle(ByVal ID As String)
End Interface
