' Gives a WPF program the My shortcuts: the running Application cast to this program's Application
' class, plus computer, user, log and window-collection objects that are created on first use.
' Each shortcut hands out its object through a ThreadSafeObjectProvider, which keeps one instance
' per thread. Windows are reached through MyWindows. Its create helper builds a window only when
' its slot is empty and refuses re-entry from that window's own constructor. The Application part
' at the end adds assembly details.
Namespace My

    <HideModuleName()>
    Module MyWpfExtension
        Private s_Computer As New ThreadSafeObjectProvider(Of Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Microsoft.VisualBasic.Logging.Log)

        Friend ReadOnly Property Application() As Application
            Get
                ' Returns Nothing when no WPF Application is running, and throws
                ' InvalidCastException if the current one is not this program's Application type.
                Return CType(System.Windows.Application.Current, Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property User() As Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Log() As Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        Friend ReadOnly Property Windows() As MyWindows
            <System.Diagnostics.DebuggerHidden()>
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        <MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")>
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' Holds the window types under construction on this thread, used as a re-entrancy
            ''' marker; it is ThreadStatic so threads do not block each other.
            ''' </summary>
            <System.ThreadStatic()>
            Private Shared s_WindowBeingCreated As Hashtable

            <System.Diagnostics.DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {System.Windows.Window, New})(ByVal Instance As T) As T
                ' An existing instance is returned unchanged, so only the first access or the
                ' first access after disposal constructs a window.
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' While T's constructor runs, its slot is still empty. Reading My.Windows
                        ' for T again would recurse without end, so the marker turns that into an
                        ' exception.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Hashtable()
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Runs even when the constructor throws, so a failed creation does not
                        ' block every later attempt.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            <System.Diagnostics.DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As System.Windows.Window)(ByRef instance As T)
                ' Clearing the caller's slot by reference makes the next access build a fresh
                ' window.
                instance = Nothing
            End Sub

            <System.Diagnostics.DebuggerHidden()>
            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Sub New()
            End Sub

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode()
            End Function

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Friend Overloads Function [GetType]() As System.Type
                Return GetType(MyWindows)
            End Function

            <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString()
            End Function

        End Class

    End Module

End Namespace

Partial Class Application

    ''' <summary>
    ''' Product name, version and the like of this program, for My.Application.Info.
    ''' </summary>
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()>
        Get
            ' Builds a new AssemblyInfo on every read, from the assembly containing this code.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
