' Supplies the My.Application, My.Computer, My.User, My.Log and My.Windows members for a WPF
' project, compiled only when _MyType is not "Empty". Computer, User and Log come from providers
' that are created along with the module. Windows gets its provider on first use, and Application
' casts the current WPF application. MyWindows exposes one property per window type. Reading a
' property creates its window through Create__Instance__ if none is held yet. Setting a property
' to Nothing clears the stored reference, so the next read builds a new window.
#If _MyType <> "Empty" Then

Namespace My
    '''<summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF specific items  
    ''' extensions.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension

        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' Left as Nothing here; the Windows property creates this provider on its first call.
        ''' </summary>
        Private s_Windows As ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        ''' <summary>
        ''' A collection that stores all available windows in the application.
        ''' These are not held on to, so forms can be garbage collected.
        ''' </summary>
        ''' <remarks>This collection is not instantiated, thus it takes no memory unless it is used.</remarks>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' Creates the window lazily on first access. Each type it creates is recorded in a
            ''' table for this thread while its constructor runs. If the type is already recorded, the
            ''' call throws instead of creating it again, so a window's constructor cannot reach itself
            ''' through My.Windows.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                ' A window that is already stored is returned unchanged, without touching the
                ' creation table.
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The table is per thread, so it is made by the first creation on each
                        ' thread and then reused for later ones.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    ' Finally removes the entry even when T's constructor throws, so one failed
                    ' creation does not block every later attempt for that type on this thread.
                    Try
                        ' The new window is only returned here; the property getter that called
                        ' this method stores it in its own field.
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                End If
                Return instance
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Only clears the caller's field through ByRef. The window object itself is left
                ' as it is, and the next property read creates a fresh instance.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Each thread sees its own table, starting as Nothing. Creating a window on one thread
            ''' therefore never trips the re-entry check on another.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' These overrides only forward to the base class. EditorBrowsable Never keeps them out
            ''' of completion lists, so My.Windows shows just the window properties.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
             Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
             Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
             Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
             Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' The backing fields are Public, so code that assigns them directly bypasses both the
            ''' lazy creation and the setters' rule that only Nothing may be assigned.
            ''' </summary>
            Public m_AlbumManager As Stardust.AlbumManager

            ''' <summary>
            ''' Every window property below follows the same pattern. Get creates the window on
            ''' first read and keeps it. Set does nothing when given the current instance and clears
            ''' the field when given Nothing. Any other value throws ArgumentException. For example,
            ''' setting My.Windows.AlbumManager to Nothing and then reading it yields a newly
            ''' constructed AlbumManager.
            ''' </summary>
            Public Property AlbumManager() As Stardust.AlbumManager
                Get
                    m_AlbumManager = Create__Instance__(m_AlbumManager)
                    Return m_AlbumManager
                End Get
                Set(ByVal value As Stardust.AlbumManager)
                    If value Is m_AlbumManager Then Return
                    If value Is Nothing Then
                        Dispose__Instance__(m_AlbumManager)
                        Return
                    End If
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            Public m_FullScreen As Stardust.FullScreen

            ''' <summary>
            ''' Same lazy-creation and Nothing-only setter pattern as AlbumManager.
            ''' </summary>
            Public Property FullScreen() As Stardust.FullScreen
                Get
                    m_FullScreen = Create__Instance__(m_FullScreen)
                    Return m_FullScreen
                End Get
                Set(ByVal value As Stardust.FullScreen)
                    If value Is m_FullScreen Then Return
                    If value Is Nothing Then
                        Dispose__Instance__(m_FullScreen)
                        Return
                    End If
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            Public m_Window1 As Stardust.Window1

            Public Property Window1() As Stardust.Window1
                Get
                    m_Window1 = Create__Instance__(m_Window1)
                    Return m_Window1
                End Get
                Set(ByVal value As Stardust.Window1)
                    If value Is m_Window1 Then Return
                    If value Is Nothing Then
                        Dispose__Instance__(m_Window1)
                        Return
                    End If
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            Public m_Window2 As Stardust.Window2

            Public Property Window2() As Stardust.Window2
                Get
                    m_Window2 = Create__Instance__(m_Window2)
                    Return m_Window2
                End Get
                Set(ByVal value As Stardust.Window2)
                    If value Is m_Window2 Then Return
                    If value Is Nothing Then
                        Dispose__Instance__(m_Window2)
                        Return
                    End If
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Casts the current WPF application to the type this property returns. This gives Nothing
        ''' when no WPF application exists, and CType throws if the running application is of a
        ''' different type.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        Friend ReadOnly Property Application() As Application
            Get
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property

        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property

        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' The getter returns the provider's MyWindows, whose properties create each window on
        ''' demand.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' Made on first use: MyWindows names WPF windows, so My.Computer and My.User also work where WPF is absent.
                If s_Windows Is Nothing Then s_Windows = New ThreadSafeObjectProvider(Of MyWindows)
                Return s_Windows.GetInstance()
            End Get
        End Property
    End Module

End Namespace

#End If
