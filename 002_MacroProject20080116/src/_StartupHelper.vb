' This file hosts the macro project inside the IDE's script engine. Through its IVbHost members,
' the host class receives a site, a window title and a parent window handle. Startup then pulls
' each named event source and the global DTE object from the site into shared module fields.
' Shutdown releases the site, then every one of those references, clearing each field after its
' release. The class also acts as the owner window, and the _Utility module supplies the release
' helpers and a way to halt the running macro thread.
Imports System
Imports EnvDTE
Imports EnvDTE80
Imports System.Threading
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.Vsa
Imports System.Windows.Forms

Public Module _Utility
    Public Sub StopDebugging()
        ' Aborting the current thread raises ThreadAbortException, which ends the running macro
        ' instead of returning to its caller.
        System.Threading.Thread.CurrentThread.Abort()
    End Sub

    ''' <summary>
    ''' Only runtime-callable COM wrappers are released; managed objects pass through untouched.
    ''' </summary>
    Private Sub ReleaseIfComObject(ByVal o As Object)
        If Runtime.InteropServices.Marshal.IsComObject(o) Then
            Runtime.InteropServices.Marshal.ReleaseComObject(o)
        End If
    End Sub

    ''' <summary>
    ''' Any exception from the release is swallowed, so a shutdown sequence continues through the
    ''' remaining references even if one release fails.
    ''' </summary>
    Sub ReleaseObject(ByVal o As Object)
        Try
            ReleaseIfComObject(o)
        Catch ex As Exception

        End Try
    End Sub
End Module

Public Class _Startup
    Implements IVbHost
    Implements IWin32Window

    ''' <summary>
    ''' Must be set through SetSite before Startup, which reads from it directly; Shutdown releases
    ''' it and sets it to Nothing.
    ''' </summary>
    Public m_pSite As IVsaSite
    Public m_strTitle As String
    ''' <summary>
    ''' IntPtr.Zero means no owner window, and GetParentWindow tests for exactly that.
    ''' </summary>
    Public m_Handle As IntPtr
    Public m_VBHost As HostServices

    Public Sub SetSite(ByVal o As IVsaSite) Implements IVbHost.SetSite
        m_pSite = o
    End Sub

    Public Sub SetTitle(ByVal str As String) Implements IVbHost.SetTitle
        m_strTitle = str
    End Sub

    Public Sub SetHandle(ByVal int As Integer) Implements IVbHost.SetHandle
        ' The integer is widened into a pointer. For example, 0 yields IntPtr.Zero, which makes
        ' GetParentWindow return Nothing.
        m_Handle = New IntPtr(int)
    End Sub

    Public Sub PushVBHostIntoLibrary() Implements IVbHost.PushVBHostIntoLibrary
        ' Keeps a HostServices instance and registers this object as the host the VB runtime
        ' library consults.
        m_VBHost = New HostServices
        HostServices.VBHost = Me
    End Sub
    Public Function GetParentWindow() As System.Windows.Forms.IWin32Window Implements IVbHost.GetParentWindow
        If m_Handle.Equals(System.IntPtr.Zero) Then
            Return Nothing
        Else
            ' Returning Me works because the class implements IWin32Window, exposing the stored
            ' handle.
            Return Me
        End If
    End Function

    Public Function GetWindowTitle() As String Implements IVbHost.GetWindowTitle
        Return m_strTitle
    End Function

    Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return m_Handle
        End Get
    End Property

    ''' <summary>
    ''' Startup calls this first, before any event source is fetched; it has no body.
    ''' </summary>
    Public Sub StartupHelper()

    End Sub

    ''' <summary>
    ''' Releases and clears every EnvironmentEvents field, then the shared DTE. Each field is set to
    ''' Nothing right after release, so no later code reaches a released wrapper.
    ''' </summary>
    Public Sub ShutdownHelper()

        ReleaseObject(DTEEvents)
        DTEEvents = Nothing
        ReleaseObject(DocumentEvents)
        DocumentEvents = Nothing
        ReleaseObject(WindowEvents)
        WindowEvents = Nothing
        ReleaseObject(TaskListEvents)
        TaskListEvents = Nothing
        ReleaseObject(FindEvents)
        FindEvents = Nothing
        ReleaseObject(OutputWindowEvents)
        OutputWindowEvents = Nothing
        ReleaseObject(SelectionEvents)
        SelectionEvents = Nothing
        ReleaseObject(BuildEvents)
        BuildEvents = Nothing
        ReleaseObject(SolutionEvents)
        SolutionEvents = Nothing
        ReleaseObject(SolutionItemsEvents)
        SolutionItemsEvents = Nothing
        ReleaseObject(MiscFilesEvents)
        MiscFilesEvents = Nothing
        ReleaseObject(DebuggerEvents)
        DebuggerEvents = Nothing

        ReleaseObject(_ApplicationObjects.DTE)
        _ApplicationObjects.DTE = Nothing

    End Sub

    Public Sub Startup() Implements IVbHost.Startup

        StartupHelper()

        Dim EventObject As Object

        ' Each source is looked up by module name and field name. A Nothing result leaves that
        ' field unassigned, so an unavailable source is simply skipped.
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "DTEEvents")
        If Not EventObject Is Nothing Then
            DTEEvents = CType(EventObject, EnvDTE.DTEEvents)
            EventObject = Nothing
        End If

        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "DocumentEvents")
        If Not EventObject Is Nothing Then
            DocumentEvents = CType(EventObject, EnvDTE.DocumentEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "WindowEvents")
        If Not EventObject Is Nothing Then
            WindowEvents = CType(EventObject, EnvDTE.WindowEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "TaskListEvents")
        If Not EventObject Is Nothing Then
            TaskListEvents = CType(EventObject, EnvDTE.TaskListEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "FindEvents")
        If Not EventObject Is Nothing Then
            FindEvents = CType(EventObject, EnvDTE.FindEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "OutputWindowEvents")
        If Not EventObject Is Nothing Then
            OutputWindowEvents = CType(EventObject, EnvDTE.OutputWindowEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "SelectionEvents")
        If Not EventObject Is Nothing Then
            SelectionEvents = CType(EventObject, EnvDTE.SelectionEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "BuildEvents")
        If Not EventObject Is Nothing Then
            BuildEvents = CType(EventObject, EnvDTE.BuildEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "SolutionEvents")
        If Not EventObject Is Nothing Then
            SolutionEvents = CType(EventObject, EnvDTE.SolutionEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "SolutionItemsEvents")
        If Not EventObject Is Nothing Then
            SolutionItemsEvents = CType(EventObject, EnvDTE.ProjectItemsEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "MiscFilesEvents")
        If Not EventObject Is Nothing Then
            MiscFilesEvents = CType(EventObject, EnvDTE.ProjectItemsEvents)
            EventObject = Nothing
        End If
        EventObject = m_pSite.GetEventSourceInstance("EnvironmentEvents", "DebuggerEvents")
        If Not EventObject Is Nothing Then
            DebuggerEvents = CType(EventObject, EnvDTE.DebuggerEvents)
            EventObject = Nothing
        End If

        ' DTE is fetched last, after all event sources, and stored in the shared
        ' _ApplicationObjects field.
        _ApplicationObjects.DTE = m_pSite.GetGlobalInstance("DTE")

    End Sub
    ''' <summary>
    ''' The site is released first, then ShutdownHelper drops the event sources and the DTE object.
    ''' </summary>
    Public Sub Shutdown() Implements IVbHost.Shutdown
        ReleaseObject(m_pSite)
        m_pSite = Nothing

        ShutdownHelper()
    End Sub
End Class

Public Module _ApplicationObjects
    ''' <summary>
    ''' Startup fills this per-context automation root and ShutdownHelper releases it.
    ''' </summary>
    <System.ContextStaticAttribute()> _
    Public DTE As EnvDTE._DTE
End Module
