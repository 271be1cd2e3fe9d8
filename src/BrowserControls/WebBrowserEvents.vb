' Extends the WinForms WebBrowser so that handlers can see and cancel navigations and new-window
' requests. When the control creates its sink, a DocumentEventSink is connected to the ActiveX
' instance through a connection point for DWebBrowserEvents2. Its BeforeNavigate2 and NewWindow3
' callbacks pass the URL, and the target frame for navigations, to the browser's On methods. Those
' methods raise the shadowing Navigating and NewWindow events and copy the handlers' Cancel back
' to the native cancel flag. DetachSink disconnects the cookie before the base detaches, and
' FeatureEnabled separately toggles a urlmon feature through P/Invoke.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace BrowserControls
    Friend Class WebBrowserEvents
        Inherits WebBrowser

        Public Sub New()
            MyBase.New()
        End Sub

        <DllImport("urlmon.dll", EntryPoint:="CoInternetSetFeatureEnabled")> _
        Private Shared Function CoInternetSetFeatureEnabled(ByVal featureEntry As Integer, _
                                 <MarshalAs(UnmanagedType.U4)> ByVal dwFlags As Integer, ByVal fEnable As Boolean) As <MarshalAs(UnmanagedType.Error)> Integer
        End Function

        Private cookie As AxHost.ConnectionPointCookie
        Private sink As DocumentEventSink
        Private _featureEnabled As Boolean = False

        ''' <summary>
        ''' The base sink is created first and stays in place, and this second sink is connected
        ''' alongside it, so the inherited WebBrowser events keep firing.
        ''' </summary>
        Protected Overrides Sub CreateSink()
            ' MAKE SURE TO CHAIN UP
            MyBase.CreateSink()

            ' Create an instance of a ConnectionPointCookie.  
            ' This will attach our sink class to the WebBrowser
            ' ActiveX control as an event sink.
            Me.sink = New DocumentEventSink(Me)
            Me.cookie = New AxHost.ConnectionPointCookie(Me.ActiveXInstance, Me.sink, GetType(DWebBrowserEvents2))

        End Sub

        ''' <summary>
        ''' The cookie is cleared after disconnecting, so a repeated detach skips the disconnect and
        ''' only reaches the base call.
        ''' </summary>
        Protected Overrides Sub DetachSink()
            ' Detach our WebBrowser ActiveX Control Event Sink
            If Not (Me.cookie Is Nothing) Then
                Me.cookie.Disconnect()
                Me.cookie = Nothing
            End If
            MyBase.DetachSink()
        End Sub

        ''' <summary>
        ''' Shadows hides the base events of the same names, so code holding this control typed as
        ''' WebBrowser still binds to the base events, not these.
        ''' </summary>
        Public Shadows Event Navigating As NavigatingHandler
        Public Shadows Event NewWindow As NewWindowHandler

        ''' <summary>
        ''' A new window has no target frame, so the args carry Nothing for it. After the handlers
        ''' run, Cancel (false unless a handler set it) goes back to the native caller through the
        ''' ByRef flag.
        ''' </summary>
        Protected Sub OnNewWindow3(ByVal url As String, ByRef cancel As Boolean)
            Dim e As New NavigationEventArgs(url, Nothing)
            RaiseEvent NewWindow(Me, e)
            cancel = e.Cancel
        End Sub

        ''' <summary>
        ''' All handlers share one args object, so a later handler sees, and can override, an
        ''' earlier handler's Cancel.
        ''' </summary>
        Protected Sub OnBeforeNavigate2(ByVal url As String, ByVal frame As String, ByRef cancel As Boolean)
            Dim e As New NavigationEventArgs(url, frame)
            RaiseEvent Navigating(Me, e)
            cancel = e.Cancel
        End Sub

        Public Property FeatureEnabled() As Boolean
            Get
                Return _featureEnabled
            End Get
            Set(ByVal value As Boolean)
                ' Native code is called only when the value changes. The field starts False, so
                ' setting False first makes no call.
                If _featureEnabled <> value Then
                    CoInternetSetFeatureEnabled(21, 2, value)
                    _featureEnabled = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Cancel is inherited from CancelEventArgs and starts false; the URL and frame are fixed
        ''' at construction.
        ''' </summary>
        Public Class NavigationEventArgs
            Inherits CancelEventArgs
            Sub New(ByVal url As String, ByVal frame As String)
                urlValue = url
                frameValue = frame
            End Sub
            Private urlValue As String
            Public ReadOnly Property Url() As String
                Get
                    Return urlValue
                End Get
            End Property
            Private frameValue As String
            Public ReadOnly Property TargetFrame() As String
                Get
                    Return frameValue
                End Get
            End Property
        End Class

        Public Delegate Sub NavigatingHandler(ByVal sender As Object, ByVal e As NavigationEventArgs)
        Public Delegate Sub NewWindowHandler(ByVal sender As Object, ByVal e As NavigationEventArgs)

        ''' <summary>
        ''' Calls reach the sink over IDispatch by DispId, so only these two members are declared,
        ''' and their ids must match the ones the browser sends.
        ''' </summary>
        <ComImport(), TypeLibType(TypeLibTypeFlags.FHidden), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("34A715A0-6587-11D0-924A-0020AFC7AC4D")> _
        Public Interface DWebBrowserEvents2
            <DispId(250)> Sub BeforeNavigate2(<[In](), MarshalAs(UnmanagedType.IDispatch)> ByVal pDisp As Object, _
                                              <[In]()> ByRef url As Object, <[In]()> ByRef flags As Object, _
                                              <[In]()> ByRef targetFrameName As Object, <[In]()> ByRef postData As Object, _
                                              <[In]()> ByRef headers As Object, <[In](), Out()> ByRef cancel As Boolean)
            <DispId(273)> Sub NewWindow3(<[In](), MarshalAs(UnmanagedType.IDispatch)> ByVal ppDisp As Object, _
                                         <[In](), Out()> ByRef cancel As Boolean, <[In]()> ByRef dwFlags As Object, _
                                         <[In]()> ByRef bstrUrlContext As Object, <[In]()> ByRef bstrUrl As Object)
        End Interface

        Private Class DocumentEventSink
            Inherits StandardOleMarshalObject
            Implements DWebBrowserEvents2
            Private browser As WebBrowserEvents
            Public Sub New(ByVal parent As WebBrowser)
                ' The cast throws unless the parent is a WebBrowserEvents; CreateSink passes Me.
                browser = CType(parent, WebBrowserEvents)
            End Sub
            Public Sub BeforeNavigate2(ByVal pDisp As Object, ByRef url As Object, ByRef flags As Object, _
                                       ByRef targetFrameName As Object, ByRef postData As Object, ByRef headers As Object, _
                                       ByRef cancel As Boolean) _
               Implements DWebBrowserEvents2.BeforeNavigate2
                ' The url and frame arrive as variants and are converted with CStr. The ByRef
                ' cancel is passed straight through, so the handlers' decision reaches the
                ' browser.
                Me.browser.OnBeforeNavigate2(CStr(url), CStr(targetFrameName), cancel)
            End Sub
            Public Sub NewWindow3(ByVal ppDisp As Object, ByRef cancel As Boolean, ByRef dwFlags As Object, _
                                  ByRef bstrUrlContext As Object, ByRef bstrUrl As Object) _
               Implements DWebBrowserEvents2.NewWindow3
                ' Only the target URL is forwarded; the flags and the context URL are dropped.
                Me.browser.OnNewWindow3(CStr(bstrUrl), cancel)
            End Sub
        End Class
    End Class
End Namespace
