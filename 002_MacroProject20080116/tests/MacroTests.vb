''' <summary>
''' Drives the macro project as the IDE's macro runtime does: through _Startup, the site from stubs/
''' and the host's way of running a macro.
''' </summary>
Public Class MacroTests
    Implements IDisposable

    ''' <summary>
    ''' StartProject assigns this when a test calls Start, and Dispose shuts it down, so each test
    ''' calls Start before it ends.
    ''' </summary>
    Private host As _Startup

    Private Function Start(ByVal solution As String) As Site
        Dim site As New Site(solution)
        host = StartProject(site)
        Return site
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Shutdown()
    End Sub

    ''' <summary>
    ''' Runs the macro on this thread, where a timer ticking inside the dialog's modal loop clicks
    ''' the button of the answer. Returns the dialog's text, or Nothing when no dialog was shown.
    ''' </summary>
    Private Shared Function Answer(ByVal result As DialogResult, ByVal macro As Action) As String
        Dim text As String = Nothing
        ' A Windows Forms timer ticks only while messages are pumped, so it runs inside the
        ' dialog's modal loop even though the macro blocks this thread.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' Ticks before any dialog opens return early and leave the timer running, so it
                ' keeps polling until one appears.
                If Application.OpenForms.Count = 0 Then Return
                timer.Stop()
                Dim dialog As Form = Application.OpenForms(0)
                ' Reads the dialog's non-public msgbox_text field by reflection, since the text is
                ' not taken from its controls.
                text = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dialog)
                ' Clicks the button whose caption matches the answer's name, e.g. DialogResult.No
                ' clicks "No".
                dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = result.ToString()).PerformClick()
            End Sub
        timer.Start()
        macro()
        ' If no dialog opened, text is still Nothing here.
        timer.Dispose()
        Return text
    End Function

    ''' <summary>
    ''' Expected calls are joined with "|". Yes closes, reopens and builds, No only reopens, and
    ''' Cancel records no calls.
    ''' </summary>
    <Theory>
    <InlineData(DialogResult.Yes, "Solution.Close(False)|Solution.Open(/tmp/a.sln)|ExecuteCommand(Build.BuildSolution)")>
    <InlineData(DialogResult.No, "Solution.Close(False)|Solution.Open(/tmp/a.sln)")>
    <InlineData(DialogResult.Cancel, "")>
    Public Sub ReloadProjectsDoesWhatTheDialogIsAnswered(ByVal result As DialogResult, ByVal calls As String)
        Dim site As Site = Start("/tmp/a.sln")
        Dim text As String = Answer(result, Sub() Macros.ReloadProjects("a.vcproj;b.vcproj"))
        Assert.StartsWith("CMake has regenerated 2 .sln", text)
        Assert.Contains("resulting in 2 more dialogs", text)
        Assert.Equal(calls, String.Join("|", site.DTE.Calls))
    End Sub

    <Fact>
    Public Sub ReloadProjectsWithNoSolutionOpenDoesNothing()
        ' An empty path makes FullName "", which the site treats as no open solution.
        Dim site As Site = Start("")
        Assert.Null(Answer(DialogResult.Cancel, Sub() Macros.ReloadProjects("a.vcproj;b.vcproj")))
        Assert.Empty(site.DTE.Calls)
    End Sub

    <Fact>
    Public Sub StopBuildCancelsTheBuild()
        Dim site As Site = Start("/tmp/a.sln")
        Assert.True(RunMacro("StopBuild", ""))
        Assert.Equal({"ExecuteCommand(Build.Cancel)"}, site.DTE.Calls)
    End Sub

    <Fact>
    Public Sub StopDebuggingEndsOnlyTheMacrosThread()
        Start("/tmp/a.sln")
        ' RunMacro returns False because the macro's thread was aborted. DTE still being set shows
        ' that the project itself stayed up.
        Assert.False(RunMacro("StopDebugging", ""))
        Assert.NotNull(_ApplicationObjects.DTE)
    End Sub

    <Fact>
    Public Sub StartupFillsEveryObjectAndShutdownClearsThem()
        Dim objects As Func(Of Object()) =
            Function() GetType(EnvironmentEvents).GetProperties().Select(Function(p) p.GetValue(Nothing)).Concat({_ApplicationObjects.DTE}).ToArray()
        Start("/tmp/a.sln")
        ' The count includes _ApplicationObjects.DTE, appended after the EnvironmentEvents
        ' properties.
        Assert.Equal(13, objects().Length)
        Assert.All(objects(), AddressOf Assert.NotNull)
        host.Shutdown()
        Assert.All(objects(), AddressOf Assert.Null)
    End Sub

    <Fact>
    Public Sub ParentWindowIsTheHostOnlyForAHandle()
        Start("")
        ' StartProject set the handle to 0, so there is no parent window until SetHandle gives
        ' one.
        Assert.Null(HostServices.VBHost.GetParentWindow())
        host.SetHandle(42)
        Assert.Equal(New IntPtr(42), HostServices.VBHost.GetParentWindow().Handle)
        Assert.Equal("Macro host", HostServices.VBHost.GetWindowTitle())
    End Sub
End Class
