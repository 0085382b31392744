' Exposes My.Computer, My.User, My.Log, My.Windows and a typed My.Application for this WPF
' project. Each of the first four properties returns the object held by its own
' ThreadSafeObjectProvider field, while My.Application casts the running WPF application object.
' MyWindows hands out one default instance per Window subclass. It creates that instance on first
' access through Create__Instance__ and clears it through Dispose__Instance__, so the next access
' builds a fresh window. A per-thread table of types under construction stops a window's own
' constructor from reaching its default instance again.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' (Module used to define the properties that are available in the My Namespace for WPF projects.)
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider field backs exactly one property below, so GetInstance returns the object
        ''' those properties share.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Logging.Log)

        ''' <summary>
        ''' 実行中のアプリケーションのアプリケーション オブジェクトを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute( _
         "Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Global.WpfApp1.Application
            Get
                ' CType returns Nothing when no WPF application is running, and throws
                ' InvalidCastException if the running application is not a WpfApp1.Application.
                Return CType(Global.System.Windows.Application.Current, Global.WpfApp1.Application)
            End Get
        End Property

        ''' <summary>
        ''' 現在のコンピュータに関する情報。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute( _
            "Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' 現在の Web またはオペレーティング システムのユーザーに関する情報。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute( _
            "Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' My.Application.Log によってサポートされているアプリケーション ログが返されます
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute( _
            "Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' すべてのアプリケーション ウィンドウに関する情報を含んでいます。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute( _
            "Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' MyGroupCollection makes each System.Windows.Window subclass reachable as a property of
        ''' this class. It routes reads through Create__Instance__ and assignments of Nothing
        ''' through Dispose__Instance__.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")> _
        Friend NotInheritable Class MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                ' An existing instance is returned unchanged, so only the first read (or the first
                ' read after disposal) constructs a window.
                If instance Is Nothing Then
                    ' Example: if window A's constructor reads A's default instance, A is already
                    ' in the table and the read throws instead of recursing without end. Reading a
                    ' different window B from A's constructor is allowed.
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The table is created lazily, once per thread, because the field is
                        ' ThreadStatic.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Finally removes the type even when the constructor throws, so a failed
                        ' construction does not block later attempts.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Clearing the caller's ByRef storage makes the next read construct a new window
                ' through Create__Instance__.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' These Object overrides only call the base versions; EditorBrowsable Never hides them
            ''' from IntelliSense.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' This hidden overload shadows Object.GetType for calls made through this class, and
            ''' it always reports MyWindows.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' ThreadStatic gives every thread its own table, so windows being built on different
            ''' threads never see each other's entries.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
        End Class
    End Module
End Namespace

#End If
