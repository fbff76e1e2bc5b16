' Stands in for the IDE's macro runtime: the site it hands to _Startup, and the IDE's automation
' object and event sources that the site serves.

''' <summary>
''' Serves the automation object as the global "DTE", and a new event source for each name that
''' the IDE's EnvDTE.Events has.
''' </summary>
Public Class Site
    Implements Microsoft.Vsa.IVsaSite

    Public ReadOnly DTE As Automation

    ''' <summary>
    ''' solution is the path of the open solution; "" means that no solution is open.
    ''' </summary>
    Public Sub New(ByVal solution As String)
        DTE = New Automation(solution)
    End Sub

    Public Function GetEventSourceInstance(ByVal itemName As String, ByVal eventSourceName As String) As Object Implements Microsoft.Vsa.IVsaSite.GetEventSourceInstance
        If GetType(EnvDTE.Events).GetProperty(eventSourceName) Is Nothing Then Return Nothing
        Return New Automation("").GetTransparentProxy()
    End Function

    Public Function GetGlobalInstance(ByVal name As String) As Object Implements Microsoft.Vsa.IVsaSite.GetGlobalInstance
        If name = "DTE" Then Return DTE.GetTransparentProxy()
        Return Nothing
    End Function
End Class

''' <summary>
''' A proxy that casts to any EnvDTE interface. It answers Solution and Solution.FullName, and
''' writes every other call it receives to standard output and to Calls.
''' </summary>
Public Class Automation
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Public FullName As String
    Public ReadOnly Calls As New List(Of String)

    Public Sub New(ByVal fullName As String)
        MyBase.New(GetType(MarshalByRefObject))
        Me.FullName = fullName
    End Sub

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return fromType.Namespace = "EnvDTE"
    End Function

    Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
        Dim c As IMethodCallMessage = msg
        Dim result As Object = Nothing
        Select Case c.MethodName
            Case "get_Solution"
                result = GetTransparentProxy()
            Case "get_FullName"
                result = FullName
            Case Else
                Dim line As String = c.MethodName & "(" & String.Join(", ", c.Args.Where(Function(a) Not "".Equals(a))) & ")"
                If c.MethodBase.DeclaringType.Name.EndsWith("Solution") Then line = "Solution." & line
                If c.MethodName = "Close" Then FullName = ""
                If c.MethodName = "Open" Then FullName = c.Args(0)
                Console.WriteLine(line)
                Calls.Add(line)
        End Select
        Return New ReturnMessage(result, Nothing, 0, c.LogicalCallContext, c)
    End Function
End Class
