' Stands in for the IDE's macro runtime: the site that it hands to the macro host.
Namespace Microsoft.Vsa
    Public Interface IVsaSite
        Function GetEventSourceInstance(ByVal itemName As String, ByVal eventSourceName As String) As Object
        Function GetGlobalInstance(ByVal name As String) As Object
    End Interface
End Namespace
