' Stand-in for the WebBrowser control's engine, a renderer that isn't rebuilt here: Mono loads it as the assembly
' mono-webkit when MONO_BROWSER_ENGINE=webkit and casts a new Mono.WebKit.WebBrowser to IWebBrowser. Navigation.Go
' fetches the page over HTTP (through http_proxy), keeps its text and finishes the load, as a browser shows an error
' page when the fetch fails; Document.Body.InnerHTML returns the text. Members that Mono's control never calls do nothing.
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services
Imports Mono.WebBrowser

Namespace Mono.WebKit

    ' IWebBrowser has an event whose handler returns a value, which Visual Basic can't declare: the engine is a proxy.
    <Engine()>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    ' Makes a new WebBrowser a proxy of the interface: one of the class itself fails when the control's finalizer calls it.
    <AttributeUsage(AttributeTargets.Class)>
    Public Class EngineAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
            Return New Engine(GetType(IWebBrowser)).GetTransparentProxy()
        End Function

    End Class

    ' Stands for the browser, its navigation, its document and the document's body alike.
    Friend Class Engine
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private Text As String = ""
        Private LoadFinished As LoadFinishedEventHandler

        Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

        Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return True
        End Function

        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            If TypeOf msg Is IConstructionCallMessage Then Return EnterpriseServicesHelper.CreateConstructionReturnMessage(msg, GetTransparentProxy())
            Dim c = DirectCast(msg, IMethodCallMessage)
            Dim type = DirectCast(c.MethodBase, MethodInfo).ReturnType
            Dim result As Object = Nothing
            Select Case c.MethodName
                Case "Load"
                    result = True
                Case "add_LoadFinished"
                    LoadFinished = c.Args(0)
                Case "get_Navigation", "get_Document", "get_Body"
                    result = GetTransparentProxy()
                Case "get_InnerHTML"
                    result = Text
                Case "Go"
                    If TypeOf c.Args(0) Is String Then Go(c.Args(0))
                Case Else
                    If type.IsValueType AndAlso type IsNot GetType(Void) Then result = Activator.CreateInstance(type)
            End Select
            Return New ReturnMessage(result, Nothing, 0, c.LogicalCallContext, c)
        End Function

        Private Sub Go(ByVal url As String)
            Try
                Text = New Net.WebClient().DownloadString(url)
            Catch ex As Exception
                Text = ex.Message
            End Try
            LoadFinished.Invoke(GetTransparentProxy(), New LoadFinishedEventArgs(url))
        End Sub

    End Class

End Namespace
