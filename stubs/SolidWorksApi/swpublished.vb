' Stand-in for the CAD host's add-in contract (SolidWorks.Interop.swpublished): the interface
' that the host calls on an add-in when it loads and unloads it.
Namespace SolidWorks.Interop.swpublished

    Public Interface SwAddin
        Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface

End Namespace
