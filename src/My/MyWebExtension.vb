' Supplies the My.Computer, My.User, My.Request, My.Response and My.Log shortcuts for web
' projects, compiled only when _MyType isn't "Empty". Computer, User and Log come from providers
' created once when the module loads, and each provider lazily builds and keeps a separate
' instance per thread. Request and Response are not cached: they are read from the current
' HttpContext each time and come back as Nothing outside a request.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' アプリケーションの MyWebExtension モジュールではモジュールレベルの My 名前空間内の型と
    ''' メンバーを使用して十分に普及している名前空間への迅速なアクセスを提供します。
    ''' </summary>
    Module MyWebExtension
        ''' <summary>
        ''' Each provider is a shared field, but the object it hands out is held per thread, so code
        ''' on different threads never shares one instance.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.ServerComputer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.WebUser)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.AspLog)
        ''' <summary>
        ''' Computer オブジェクトへのアクセスを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.ServerComputer
            Get
                ' The first access on a thread creates the object, and later accesses on that
                ' thread return the same one.
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' User オブジェクトへのアクセスを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.WebUser
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Request オブジェクトへのアクセスを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        <Global.System.ComponentModel.Design.HelpKeyword("My.Request")> _
        Friend ReadOnly Property Request() As Global.System.Web.HttpRequest
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' HttpContext.Current is read once into a local so the null check and the property
                ' read use the same context.
                Dim CurrentContext As Global.System.Web.HttpContext = Global.System.Web.HttpContext.Current
                If CurrentContext IsNot Nothing Then
                    Return CurrentContext.Request
                End If
                ' On a thread with no current request, such as a background worker, the result is
                ' Nothing, so callers must check before use.
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Response オブジェクトへのアクセスを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        <Global.System.ComponentModel.Design.HelpKeyword("My.Response")> _
        Friend ReadOnly Property Response() As Global.System.Web.HttpResponse
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                Dim CurrentContext As Global.System.Web.HttpContext = Global.System.Web.HttpContext.Current
                If CurrentContext IsNot Nothing Then
                    Return CurrentContext.Response
                End If
                ' Same rule as Request: with no current context, callers get Nothing.
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Asp ログ オブジェクトへのアクセスを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.AspLog
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
     End Module
End Namespace

#End If
