' Stands in for the IDE's macro runtime: the host interface that it drives _Startup through.
Public Interface IVbHost
    Inherits Microsoft.VisualBasic.CompilerServices.IVbHost
    Sub SetSite(ByVal o As Microsoft.Vsa.IVsaSite)
    Sub SetTitle(ByVal str As String)
    Sub SetHandle(ByVal int As Integer)
    Sub PushVBHostIntoLibrary()
    Sub Startup()
    Sub Shutdown()
End Interface
