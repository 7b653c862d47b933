' Builds the page that tells a visitor their IP address is blocked. It lays out the head (icon,
' stylesheet, title, a literal for extra styling), then a form holding a Telerik script manager
' and a code block. Most fixed markup comes from one shared resource string, read in slices by
' offset and length. The code block's render delegate mixes those slices with its two images and
' the encoded client IP address. The shared resource and dependency list are loaded once, by the
' first instance built, and every instance builds its own control tree in FrameworkInitialize.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    Public Class error_blockedipaddress_aspx
        Inherits Global.error_blockedipaddress

        ''' <summary>
        ''' Set by the first constructor run, so the resource read and dependency wrapping happen
        ''' once per application domain and all later instances reuse the shared fields.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/error/blockedipaddress.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(1) makes a two-element array: the markup file and its code-behind
                ' file.
                Dim dependencies As String() = New String(1) {}
                dependencies(0) = "~/error/blockedipaddress.aspx"
                dependencies(1) = "~/error/blockedipaddress.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False turns off name-based event wiring, so the code-behind's Page_Load runs
        ''' only through its Handles Me.Load clause.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlIconLink() As HtmlLink
            Dim iconLink As New HtmlLink()
            CType(iconLink, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            CType(iconLink, IAttributeAccessor).SetAttribute("type", "image/x-icon")
            iconLink.Href = "~/images/favicon.ico"
            Return iconLink
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlStylesheetLink() As HtmlLink
            Dim styleLink As New HtmlLink()
            styleLink.Href = "~/App_Themes/stylesheet-8000.css"
            CType(styleLink, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(styleLink, IAttributeAccessor).SetAttribute("type", "text/css")
            Return styleLink
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlTitle() As HtmlTitle
            Dim pageTitle As New HtmlTitle()
            Return pageTitle
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControllitHead() As Literal
            Dim headLiteral As New Literal()
            ' Assigning the page field lets Page_Load in the code-behind write styling into this
            ' literal. It is added after the stylesheet link, so its output follows that link in
            ' the head.
            litHead = headLiteral
            headLiteral.ID = "litHead"
            Return headLiteral
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(__BuildControlIconLink())
            parser.AddParsedSubObject(__BuildControlStylesheetLink())
            parser.AddParsedSubObject(__BuildControlTitle())
            parser.AddParsedSubObject(__BuildControllitHead())
            ' Writes the resource slice at offset 0 with length 550. The render delegate picks up
            ' at offset 550, so the slices run one after another with no gap.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 550, True))
            Return head
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlRadScriptManager2() As Telerik.Web.UI.RadScriptManager
            Dim manager As New Telerik.Web.UI.RadScriptManager()
            RadScriptManager2 = manager
            manager.ID = "RadScriptManager2"
            ' The value is in seconds, so asynchronous postbacks may run for up to one hour.
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlImg1() As HtmlImage
            Dim logoImage As New HtmlImage()
            Img1 = logoImage
            logoImage.ID = "Img1"
            logoImage.Src = "/images/logos/passwordstate_logo.png"
            logoImage.Alt = "Passwordstate Home Page"
            CType(logoImage, IAttributeAccessor).SetAttribute("style", "float: left; border-style: none; margin-left: -3px; padding-right: 10px;")
            Return logoImage
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlImage1() As System.Web.UI.WebControls.Image
            Dim errorImage As New System.Web.UI.WebControls.Image()
            Image1 = errorImage
            ' The skin is applied before ID, URL and alignment are set, so these explicit values
            ' replace any values the skin supplies.
            errorImage.ApplyStyleSheetSkin(Me)
            errorImage.ID = "Image1"
            errorImage.ImageUrl = "~/images/black-error-16.png"
            errorImage.ImageAlign = System.Web.UI.WebControls.ImageAlign.Baseline
            Return errorImage
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlRadCodeBlock2() As Telerik.Web.UI.RadCodeBlock
            Dim codeBlock As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock2 = codeBlock
            codeBlock.ID = "RadCodeBlock2"
            Dim parser As IParserAccessor = codeBlock
            parser.AddParsedSubObject(__BuildControlImg1())
            parser.AddParsedSubObject(__BuildControlImage1())
            ' The delegate replaces normal child rendering. The two images are written only where
            ' __RenderRadCodeBlock2 renders them by index, so changing the order of the two
            ' AddParsedSubObject calls above would swap them on the page.
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderRadCodeBlock2))
            Return codeBlock
        End Function

        Private Sub __RenderRadCodeBlock2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            ' The slices are contiguous: 550+403=953, and 953+531=1484. Changing the markup
            ' between them means every later offset must move with it.
            Me.WriteUTF8ResourceString(__w, 550, 403, True)
            ' Controls(0) is Img1 and Controls(1) is Image1, matching the order they were added in
            ' __BuildControlRadCodeBlock2.
            parameterContainer.Controls(0).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 953, 531, True)
            parameterContainer.Controls(1).RenderControl(__w)
            __w.Write("&nbsp;Blocked IP Address</div> " & vbCrLf & "                <div class=""line"" style=""width: 220px;""></div>" & vbCrLf & "                It appears your IP Address of <strong>'")
            ' The address is HTML-encoded before it is placed inside the quoted strong element, so
            ' characters such as < or quotes show as text instead of markup.
            __w.Write(HttpUtility.HtmlEncode(Passwordstate.Common.GetIPAddress()))
            Me.WriteUTF8ResourceString(__w, 1484, 318, True)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(__BuildControlRadScriptManager2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(__BuildControlRadCodeBlock2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As error_blockedipaddress_aspx)
            ' Encrypts view state for this page whether or not any control asks for it.
            __ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim parser As IParserAccessor = __ctrl
            ' Children are added in document order: doctype and html opening, head, body opening,
            ' form, then closing tags. Rendering follows this order.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(__BuildControlHead1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body class=""PageBackground"">" & vbCrLf))
            parser.AddParsedSubObject(__BuildControlform1())
            parser.AddParsedSubObject(New LiteralControl("         " & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Points the page at the shared resource from offset 0. This must run before
            ' __BuildControlTree, because the slices written later resolve against this pointer.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation, so later reads of form, query string or cookie values
            ' are checked for dangerous input.
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -187405871
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
