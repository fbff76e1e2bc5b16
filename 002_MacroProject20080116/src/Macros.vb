' These macros react to CMake regenerating build files. One asks whether to reopen the current
' solution and optionally rebuild it; the other cancels a running build. Both drive the IDE
' through the DTE automation object and accept a semicolon-separated project list, which only the
' reload macro reads.
Imports System
Imports EnvDTE
Imports EnvDTE80
Imports System.IO

Public Module Macros

    Public Sub ReloadProjects(Optional ByVal projects As String = "")
        ' An empty or Nothing path means there is no solution to reopen, so the macro returns
        ' without prompting.
        Dim sln As String = DTE.Solution.FullName
        If Not sln Is Nothing Then
          If sln <> "" Then
            ' Split never returns an empty array, so an omitted or empty list still counts as 1,
            ' and "a;b" counts as 2.
            Dim afxProjects As String() = projects.Split(";")
            Dim msg As String = "CMake has regenerated " & afxProjects.Length, dtr As MsgBoxResult
            msg += " .sln and/or .vcproj files."
            msg += vbCrLf + vbCrLf + "Click:"
            msg += vbCrLf + "  -- Yes to reload the whole"
            msg += " solution and issue a new Build Solution command."
            msg += vbCrLf + "  -- No to reload the whole solution"
            msg += " and stop the build."
            msg += vbCrLf + "  -- Cancel to do nothing."
            msg += vbCrLf + vbCrLf + "(After clicking Cancel, Visual Studio will"
            msg += " likely prompt to reload each .vcproj file individually,"
            msg += " resulting in " & afxProjects.Length & " more dialogs...)"
            dtr = MsgBox(msg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.MsgBoxSetForeground, "CMake - Automatically reload and build?")
            ' Yes and No both reopen the solution, and only Yes then starts a build. Cancel, or
            ' closing the dialog, leaves everything as it is.
            If dtr = vbYes Or dtr = vbNo Then
              ' Close(False) closes without saving, so the regenerated files on disk are kept.
              ' The solution is reopened by the path captured earlier.
              DTE.Solution.Close(False)
              DTE.Solution.Open(sln)
              If dtr = vbYes Then
                DTE.ExecuteCommand("Build.BuildSolution", "")
              End If
            End If
          End If
        End If
    End Sub

    ''' <summary>
    ''' The projects argument is never read; the build is stopped through the IDE command.
    ''' </summary>
    Public Sub StopBuild(Optional ByVal projects As String = "")
          DTE.ExecuteCommand("Build.Cancel" , "")
    End Sub

End Module
