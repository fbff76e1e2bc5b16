' Stands in for the IDE's macro runtime: creates the macro project's _Startup, hands it a site,
' runs one macro on a thread of its own and shuts the project down.
' Usage: MacroHost.exe <solution path> <macro> [argument]

Public Module MacroHost
    Sub Main(ByVal args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: MacroHost.exe <solution path> <ReloadProjects|StopBuild|StopDebugging> [argument]")
            Environment.Exit(2)
        End If
        Dim host As _Startup = StartProject(New Site(args(0)))
        RunMacro(args(1), If(args.Length > 2, args(2), ""))
        host.Shutdown()
    End Sub

    ''' <summary>
    ''' Creates the macro project's _Startup and starts it on the site, as the runtime does.
    ''' </summary>
    Public Function StartProject(ByVal site As Site) As _Startup
        Dim host As New _Startup
        host.SetSite(site)
        host.SetTitle("Macro host")
        host.SetHandle(0)
        host.PushVBHostIntoLibrary()
        host.Startup()
        Return host
    End Function

    ''' <summary>
    ''' Runs the macro on an STA thread of its own and waits for it. Returns False when the macro's
    ''' thread was aborted, or when there is no macro of that name.
    ''' </summary>
    Public Function RunMacro(ByVal name As String, ByVal argument As String) As Boolean
        Dim finished As Boolean = False
        Dim worker As New Thread(
            Sub()
                Try
                    Select Case name
                        Case "ReloadProjects" : Macros.ReloadProjects(argument)
                        Case "StopBuild" : Macros.StopBuild(argument)
                        Case "StopDebugging" : _Utility.StopDebugging()
                        Case Else
                            Console.Error.WriteLine("No macro named " & name)
                            Return
                    End Select
                    finished = True
                Catch ex As ThreadAbortException
                    Thread.ResetAbort()
                    Console.WriteLine("Macro " & name & " was stopped.")
                End Try
            End Sub)
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        worker.Join()
        Return finished
    End Function
End Module
