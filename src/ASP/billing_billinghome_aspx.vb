' Assembles the billing home page on top of Billing_BillingHome. The first instance of the class
' loads a shared string resource and the list of files the page depends on, and later instances
' reuse both. FrameworkInitialize points rendering at that resource, builds the control tree and
' registers the dependencies. The tree fills two master-page placeholders, and their render
' delegates write resource chunks with today's date and a session value in between.
Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class billing_billinghome_aspx
        Inherits Global.Billing_BillingHome

        ''' <summary>
        ''' Guards the shared setup, so only the first instance reads the resource and wraps the
        ''' dependencies, and later instances reuse these shared fields.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/Billing/BillingHome.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' Declaring (7) gives eight slots, indices 0 to 7, one for each path below.
                Dim dependencies(7) As String
                dependencies(0) = "~/Billing/BillingHome.aspx"
                dependencies(1) = "~/Billing/BillingHome.master"
                dependencies(2) = "~/Billing/BillingHome.master.vb"
                dependencies(3) = "~/UIComponents/Alerts.ascx"
                dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
                dependencies(5) = "~/UIComponents/ToolBar.ascx"
                dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
                dependencies(7) = "~/Billing/BillingHome.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' Returning False stops handlers from being wired by name, so Page_Load in the
                ' base class runs through its Handles Me.Load clause.
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent1(ByVal __ctrl As System.Web.UI.Control)
            __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf __RenderContent1))
        End Sub

        Private Sub __RenderContent1(ByVal __w As System.Web.UI.HtmlTextWriter, ByVal parameterContainer As System.Web.UI.Control)
            ' The resource chunks are contiguous: 0 to 4677, then 2231 bytes ending at 6908, then
            ' 5794 bytes ending at 12702, so each direct write fills a gap in one continuous piece
            ' of markup.
            Me.WriteUTF8ResourceString(__w, 0, 4677, True)
            ' Both date writes use the current culture, so for 5 March the month abbreviation and
            ' the "/" separator follow that culture, as in "05 Mar 2024".
            __w.Write(Date.Today.ToString("dd MMM yyyy"))
            ' Closes the preceding script string and opens the value given to #txtSelectedDate, so
            ' the next date lands inside that call.
            __w.Write("');" & vbCrLf & vbCrLf & "            $('#txtSelectedDate').val('")
            __w.Write(Date.Today.ToString("dd/MM/yyyy"))
            Me.WriteUTF8ResourceString(__w, 4677, 2231, True)
            __w.Write(Session("CounterCode"))
            Me.WriteUTF8ResourceString(__w, 6908, 5794, True)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlContent2(ByVal __ctrl As System.Web.UI.Control)
            __ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf __RenderContent2))
        End Sub

        Private Sub __RenderContent2(ByVal __w As System.Web.UI.HtmlTextWriter, ByVal parameterContainer As System.Web.UI.Control)
            ' Picks up the resource at 12702, and 12702 + 702 = 13404 is where the closing
            ' 518-byte chunk starts.
            Me.WriteUTF8ResourceString(__w, 12702, 702, True)
            __w.Write(Date.Today.ToString("dd/MM/yyyy"))
            Me.WriteUTF8ResourceString(__w, 13404, 518, True)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As billing_billinghome_aspx)
            __ctrl.Title = ""
            __ctrl.MasterPageFile = "~/Billing/BillingHome.master"
            ' Runs before any content renders, so a culture set here governs the date formats
            ' written by the render methods.
            InitializeCulture()
            ' The names passed to AddContentTemplate select the master-page placeholders that each
            ' template fills.
            AddContentTemplate("Masterhead", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControlContent1)))
            AddContentTemplate("DoctorContentPlaceHolder", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf __BuildControlContent2)))
            Dim parser As System.Web.UI.IParserAccessor = __ctrl
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf))
            parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must follow the constructor, which filled __stringResource, because the offsets used
            ' by WriteUTF8ResourceString are read against this pointer.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1677213986
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
