' Renders the CareDesk home page on top of its code-behind class by filling two content
' placeholders of the CareDeskHome master page. The first constructor run loads a shared string
' resource and dependency list. FrameworkInitialize then points the page at that resource, builds
' the control tree and registers the dependencies. At render time each content block writes slices
' of the resource, interleaved with request values, today's date and the session user code.
Imports System.Web
Imports System.Web.UI

Namespace ASP
    Public Class caredesk_caredeskhome_aspx
        Inherits Global.CareDesk_CareDeskHome

        ''' <summary>
        ''' Set after the first constructor fills the two shared fields below, so later instances
        ''' reuse them instead of reloading.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/CareDesk/CareDeskHome.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(7) allocates eight slots, indices 0 to 7, one for each path listed
                ' below.
                Dim dependencies As String() = New String(7) {}
                dependencies(0) = "~/CareDesk/CareDeskHome.aspx"
                dependencies(1) = "~/CareDesk/CareDeskHome.master"
                dependencies(2) = "~/CareDesk/CareDeskHome.master.vb"
                dependencies(3) = "~/UIComponents/Alerts.ascx"
                dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
                dependencies(5) = "~/UIComponents/ToolBar.ascx"
                dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
                dependencies(7) = "~/CareDesk/CareDeskHome.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As Control)
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent1))
        End Sub

        Private Sub __RenderContent1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Each resource write takes an offset and a length, and each range starts where the
            ' previous one ended, e.g. 0+269 = 269 and 269+925 = 1194, so changing one length
            ' shifts every later offset.
            Me.WriteUTF8ResourceString(__w, 0, 269, True)
            ' Request values pass through JavaScriptStringEncode because they are written inside
            ' single-quoted script string literals that the surrounding literal text opens and
            ' closes.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("App")))
            __w.Write("') {" & vbCrLf & "                SetDocScreen('App');" & vbCrLf & "            }" & vbCrLf & "            else if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DModule")))
            __w.Write("' == ""GS"") {" & vbCrLf & "                SetDocScreen('GS');" & vbCrLf & "            }" & vbCrLf & "            else {" & vbCrLf & "                SetDocScreen('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("callTo")))
            Me.WriteUTF8ResourceString(__w, 269, 925, True)
            ' Today's date is written twice in different formats: dd MMM yyyy for display text and
            ' dd-MM-yyyy as the initial value of txtSelectedDate.
            __w.Write(DateTime.Today.ToString("dd MMM yyyy"))
            __w.Write("');" & vbCrLf & vbCrLf & "            $('#txtSelectedDate').val('")
            __w.Write(DateTime.Today.ToString("dd-MM-yyyy"))
            Me.WriteUTF8ResourceString(__w, 1194, 11706, True)
            __w.Write(Session("UserCode"))
            Me.WriteUTF8ResourceString(__w, 12900, 1508, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DModule")))
            Me.WriteUTF8ResourceString(__w, 14408, 5593, True)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlContent2(ByVal __ctrl As Control)
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderContent2))
        End Sub

        Private Sub __RenderContent2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            ' Picks up where the first block stopped: 14408+5593 = 20001, then 20001+851 = 20852.
            Me.WriteUTF8ResourceString(__w, 20001, 851, True)
            __w.Write(DateTime.Today.ToString("dd/MM/yyyy"))
            Me.WriteUTF8ResourceString(__w, 20852, 4194, True)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As caredesk_caredeskhome_aspx)
            __ctrl.MasterPageFile = "~/CareDesk/CareDeskHome.master"
            InitializeCulture()
            ' Each name must match a content placeholder in the master page, and each template
            ' only attaches its render delegate to the content control.
            AddContentTemplate("MasterHead", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent1)))
            AddContentTemplate("DoctorContentPlaceHolder", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControlContent2)))
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must run before __BuildControlTree so the render methods can read the shared
            ' resource.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation for this page's input collections.
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 572851279
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
