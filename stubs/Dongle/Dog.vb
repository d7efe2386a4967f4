' Stand-in for the USB licence dongle reader GetWcfDataSet.Dog (getDogId reads the id of the dongle
' plugged into the till). The dongle is a licence device and there is none here, so this stand-in
' always refuses: getDogId throws as the reader does when it finds no dongle, and every caller's
' check stays in force (the callers log "【DOG】" and carry on with an empty id).
' Compiled into 008_GetWcfDataSet (linked from its .vbproj), so the type is GetWcfDataSet.Dog.
Public Class Dog
    Public Shared Function getDogId() As String
        Throw New ApplicationException("No dongle found")
    End Function
End Class
