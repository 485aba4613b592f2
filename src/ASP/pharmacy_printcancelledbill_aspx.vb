' Builds the control tree for the cancelled-bill print page and renders it. The constructor loads
' the shared string resource and the file dependencies once per type. FrameworkInitialize then
' points the page at that resource and assembles the tree: a head holding a viewport meta tag,
' five link tags and a title, followed by a form. The form's hidden title span and print-area div
' are stored in the inherited spTitle and PrintAreaDiv fields, which the code-behind fills during
' Load. The head uses its own render delegate, which interleaves its children with fixed markup
' and resource text.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    Public Class pharmacy_printcancelledbill_aspx
        Inherits Global.Pharmacy_PrintCancelledBill

        ''' <summary>
        ''' Shared across all instances and set True after the first constructor run, so the
        ''' resource read and the dependency list happen once per type rather than once per request.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __stringResource As Object
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/Pharmacy/PrintCancelledBill.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(1) allocates two slots (upper bound 1), one for the markup file and
                ' one for its code-behind; they are wrapped here once and added to every page
                ' instance in FrameworkInitialize.
                Dim dependencies As String() = New String(1) {}
                dependencies(0) = "~/Pharmacy/PrintCancelledBill.aspx"
                dependencies(1) = "~/Pharmacy/PrintCancelledBill.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' With this off, methods are not hooked to page events by name; the code-behind's
        ''' Page_Load runs because it is attached with Handles Me.Load.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlMeta
            Dim meta As New HtmlMeta()
            meta.Content = "width=device-width, initial-scale=1.0, maximum-scale=1.0, user-scalable=0"
            meta.Name = "viewport"
            Return meta
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/bluestyle.css"
            ' rel and type are set as raw attributes through IAttributeAccessor, while Href uses
            ' the typed property.
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/StyleReport.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/EMRPatientRecord.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "Stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim link As New HtmlLink()
            ' The favicon link gets only rel and href, with no type attribute.
            CType(link, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
            link.Href = "../img/favicon.ico"
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/EMRStyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "Stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlTitle
            Dim title As New HtmlTitle()
            ' Added empty; the head's render delegate renders it as child index 6.
            Return title
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlHead1() As HtmlHead
            ' Assigned to the inherited Head1 field so page code can reach the head.
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim meta As HtmlMeta = __BuildControl__control2()
            ' Children are added in a fixed order that __RenderHead1 relies on by index (0 meta,
            ' 1–3 the first three stylesheets, 4 favicon, 5 EMRStyle sheet, 6 title), so inserting
            ' or reordering here changes what each index renders.
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(meta)
            Dim link1 As HtmlLink = __BuildControl__control3()
            parser.AddParsedSubObject(link1)
            Dim link2 As HtmlLink = __BuildControl__control4()
            parser.AddParsedSubObject(link2)
            Dim link3 As HtmlLink = __BuildControl__control5()
            parser.AddParsedSubObject(link3)
            Dim link4 As HtmlLink = __BuildControl__control6()
            parser.AddParsedSubObject(link4)
            Dim link5 As HtmlLink = __BuildControl__control7()
            parser.AddParsedSubObject(link5)
            Dim title As HtmlTitle = __BuildControl__control8()
            parser.AddParsedSubObject(title)
            ' Replaces the head's normal child rendering, so only what __RenderHead1 writes
            ' reaches the output.
            head.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderHead1))
            Return head
        End Function

        Private Sub __RenderHead1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            parameterContainer.Controls(3).RenderControl(__w)
            ' The jQuery script tag is written after the first three stylesheets (indexes 1–3) and
            ' before the favicon, the EMRStyle sheet, the title and the resource text that
            ' follows.
            __w.Write(vbCrLf & "   <script type=""text/javascript"" src=""../jqueryui/js/jquery-1.9.0.js""></script>" & vbCrLf & "    ")
            parameterContainer.Controls(4).RenderControl(__w)
            parameterContainer.Controls(5).RenderControl(__w)
            parameterContainer.Controls(6).RenderControl(__w)
            ' Writes two consecutive spans of the page's string resource (offset 0, length 261,
            ' then offset 261, length 2542) around the Page query value; 261 + 2542 = 2803, which
            ' is where the resource literal inside the form starts.
            Me.WriteUTF8ResourceString(__w, 0, 261, True)
            ' The Page request value is HTML-encoded before it enters the head markup, so
            ' characters such as < or & arrive as entities.
            __w.Write(HttpUtility.HtmlEncode(Request("Page")))
            Me.WriteUTF8ResourceString(__w, 261, 2542, True)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlspTitle() As HtmlGenericControl
            Dim span As New HtmlGenericControl("span")
            ' Stored in the inherited spTitle field; the code-behind empties its text when it
            ' builds the printout.
            spTitle = span
            span.ID = "spTitle"
            Dim parser As IParserAccessor = span
            parser.AddParsedSubObject(New LiteralControl("Print Preview"))
            Return span
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlPrintAreaDiv() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            ' Stored in the inherited PrintAreaDiv field; the code-behind replaces this whitespace
            ' child with the filled template through InnerHtml.
            PrintAreaDiv = div
            div.ID = "PrintAreaDiv"
            CType(div, IAttributeAccessor).SetAttribute("style", "display:block; width:100%")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            Return div
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            ' The title span sits inside a TitleDisplay div hidden with display:none, so its Print
            ' Preview text does not show even before the code-behind clears it.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div>" & vbCrLf & "        <div class=""TitleDisplay"" style=""display:none"">"))
            Dim titleSpan As HtmlGenericControl = __BuildControlspTitle()
            parser.AddParsedSubObject(titleSpan)
            ' The markup between the title block and the print area comes from the string resource
            ' at offset 2803, length 628, directly after the spans the head writes.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2803, 628, True))
            Dim printArea As HtmlGenericControl = __BuildControlPrintAreaDiv()
            parser.AddParsedSubObject(printArea)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "    </div>" & vbCrLf & "    "))
            Return form
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As pharmacy_printcancelledbill_aspx)
            ' Culture is set before any child control is created.
            InitializeCulture()
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            Dim head As HtmlHead = __BuildControlHead1()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            Dim form As HtmlForm = __BuildControlform1()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The resource pointer must be set before __BuildControlTree, because the form's
            ' resource-based literal and the head's render delegate both read from it.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            ' Request validation is switched on after the tree is built, so later reads of the
            ' query string and form, such as those in Page_Load, are checked.
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1302171516
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
