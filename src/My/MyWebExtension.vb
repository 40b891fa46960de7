#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Módulo usado para definir las propiedades que están disponibles en el espacio de nombres My para proyectos web.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWebExtension
        ''' <summary>
        ''' Each provider creates its object with New on the first GetInstance call and returns that
        ''' same object on later calls in the same context. So Computer, User, Log and Application
        ''' each return a shared instance, not a new one per call.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.ServerComputer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.WebUser)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.AspLog)
        ''' <summary>
        ''' Gives back the MyApplication declared at the end of this file, which extends
        ''' ApplicationBase.
        ''' </summary>
        Private s_Application As New ThreadSafeObjectProvider(Of MyApplication)
        ''' <summary>
        ''' Devuelve información sobre la aplicación web actual.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As MyApplication
            Get
                Return s_Application.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Devuelve información del equipo de host.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.ServerComputer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Devuelve información sobre el usuario web actual.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.WebUser
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Devuelve un objeto de Request utilizado para acceder a las peticiones de la solicitud actual.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode()")> _
        <Global.System.ComponentModel.Design.HelpKeyword("My.Request")> _
        Friend ReadOnly Property Request() As Global.System.Web.HttpRequest
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' HttpContext.Current is Nothing when no request is being processed, for example
                ' on a thread the application starts itself. Request then returns Nothing instead
                ' of throwing, so callers must check the result.
                Dim CurrentContext As Global.System.Web.HttpContext = Global.System.Web.HttpContext.Current
                If CurrentContext IsNot Nothing Then
                    Return CurrentContext.Request
                End If
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Devuelve un objeto de Response utilizado para acceder a la respuesta de salida HTTP.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode()")> _
        <Global.System.ComponentModel.Design.HelpKeyword("My.Response")> _
        Friend ReadOnly Property Response() As Global.System.Web.HttpResponse
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' This uses the same guard as Request: Response is Nothing when no HTTP request is
                ' being processed.
                Dim CurrentContext As Global.System.Web.HttpContext = Global.System.Web.HttpContext.Current
                If CurrentContext IsNot Nothing Then
                    Return CurrentContext.Response
                End If
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Devuelve el objeto de registro asp.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.AspLog
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' As with Request and Response, DebuggerHidden stops the debugger from stepping
                ' into this getter.
                Return s_Log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Proporciona acceso a WebServices agregados a este proyecto.
        ''' </summary>
        <Global.System.ComponentModel.Design.HelpKeyword("My.WebServices")> _
        Friend ReadOnly Property WebServices() As MyWebServices
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' m_MyWebServicesObjectProvider is declared at the end of the module. Module field
                ' initializers run before any module member executes, so the order of declaration
                ' does not matter here.
                Return m_MyWebServicesObjectProvider.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' MyGroupCollection makes each project class that derives from SoapHttpClientProtocol
        ''' appear as a property of MyWebServices. Those properties are filled through
        ''' Create__Instance__ and cleared through Dispose__Instance__. EditorBrowsable Never hides
        ''' the type from completion lists.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Web.Services.Protocols.SoapHttpClientProtocol", "Create__Instance__", "Dispose__Instance__", "")> _
        Friend NotInheritable Class MyWebServices
            ''' <summary>
            ''' Equals, GetHashCode and ToString only delegate to the base Object versions.
            ''' Overriding them lets EditorBrowsable hide them when browsing My.WebServices.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerHidden()> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerHidden()> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' Overloads GetType so it can be hidden in the same way. It returns the static
            ''' MyWebServices type, which always matches the runtime type because the class is
            ''' NotInheritable.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerHidden()> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWebServices)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never), Global.System.Diagnostics.DebuggerHidden()> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function
            ''' <summary>
            ''' Creates instances lazily. The first access passes Nothing and gets a new T; later
            ''' accesses get the stored instance back. The New constraint is what permits New T().
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New})(ByVal instance As T) As T
                If instance Is Nothing Then
                    Return New T()
                Else
                    Return instance
                End If
            End Function

            ''' <summary>
            ''' ByRef lets this method clear the caller's backing field itself, so the next read of
            ''' that proxy builds a fresh one through Create__Instance__.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' A public parameterless constructor is needed because ThreadSafeObjectProvider
            ''' constrains its type parameter with New.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

        End Class

        ''' <summary>
        ''' This provider backs WebServices. Like the others, it yields one MyWebServices per
        ''' context, so proxies created through that object are reused.
        ''' </summary>
        Private ReadOnly m_MyWebServicesObjectProvider As New ThreadSafeObjectProvider(Of MyWebServices)
    End Module

    Partial Friend Class MyApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase
    End Class
End Namespace

#End If
