' Builds a printable report of cancelled pharmacy bills for a date range given in the query
' string. Page_Load reads the hospital settings on every request and, on the first request only,
' parses fdate and tdate as dd/MM/yyyy before calling PrintCancelledBill. That method loads the
' PrintCancelledBill.htm template, fills its placeholders and splices in the table that
' CancelledBills builds from PharmacyBLL rows, then puts the result into PrintAreaDiv. Each method
' logs and swallows its own exceptions, so a failure leaves a partly filled or empty print area
' instead of an error page.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain.BaseBLL

Partial Class Pharmacy_PrintCancelledBill
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Hospital decimal setting, refreshed on every load from the first hospital record.
    ''' </summary>
    Dim decimalCount As Decimal
    Dim _genFun As New GenFunction
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim hospitaldtls As New HospitalDto
            Dim method As New HospitalBLL
            Dim gen As New GenFunction
            Dim criteria As New Criteria
            ' Takes the first hospital record returned for an empty Criteria; if none comes back,
            ' the indexing throws and the catch below logs it, so no report is built.
            hospitaldtls = method.Retrieve(criteria)(0)
            decimalCount = hospitaldtls.HospitalDecimal
            ' The report is built only on the first request; a postback builds nothing here.
            If Not IsPostBack Then
                Dim frmVal As Date = Nothing
                gen.ConvertToDate(Request("fdate"), frmVal, "dd/MM/yyyy")
                Dim toVal As Date = Nothing
                gen.ConvertToDate(Request("tdate"), toVal, "dd/MM/yyyy")
                PrintCancelledBill(frmVal, toVal)
            End If
            ' The session is checked after the report is built, and on postbacks as well.
            gen.CheckSession()
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Print Function for print preview option
    ''' </summary>
    Private Sub PrintCancelledBill(ByVal frmVal As Date, ByVal toVal As Date)
        Dim htmlData As String = ""
        Dim objstr As IO.StreamReader

        Try
            ' Empties the Print Preview text in the hidden title span.
            spTitle.InnerText = ""

            'get the template cal the find and replace function text builder for attch the print area
            Dim pathObj As IO.FileInfo
            Dim path As String
            ' The template is read from the Html folder under the application root on every call.
            path = Server.MapPath("~") + "\Html\"
            pathObj = New IO.FileInfo(path + "PrintCancelledBill.htm")
            objstr = pathObj.OpenText()
            ' The whole template is HTML-decoded before the placeholders are replaced, so entities
            ' in the file become literal characters.
            htmlData = Server.HtmlDecode(objstr.ReadToEnd())
            objstr.Close()
            _genFun.HospitalInformation(htmlData, "")
            ' InvariantCulture keeps the slash separators and digits fixed whatever the thread
            ' culture is.
            Dim printdate As String = Date.Today.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            ' From and To show the raw query strings, HTML-encoded, rather than the parsed dates,
            ' so an unparsable fdate still prints exactly as it was passed.
            htmlData = htmlData.Replace("[FromDate]", Server.HtmlEncode(Request("fdate")))
            htmlData = htmlData.Replace("[ToDate]", Server.HtmlEncode(Request("tdate")))
            htmlData = htmlData.Replace("[PrintedDate]", printdate)
            ' The session user name is proper-cased before encoding, so ADMIN USER becomes Admin
            ' User.
            htmlData = htmlData.Replace("[UserName]", Server.HtmlEncode(StrConv(Session("UserName"), VbStrConv.ProperCase)))
            ' The output of CancelledBills is inserted as markup, without encoding.
            htmlData = htmlData.Replace("[data]", CancelledBills(frmVal, toVal))
            PrintAreaDiv.InnerHtml = htmlData
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Method GetCancelled Bills
    ''' </summary>
    Public Function CancelledBills(ByVal frmVal As Date, ByVal toVal As Date) As String
        Dim dtCanBill As New DataTable()
        Dim dtHead As New DataTable()
        Dim findinghtmlcontent As New Text.StringBuilder()
        Dim method As New PharmacyBLL
        Dim count As Integer = 0
        Try
            ' The session PHCode value is passed as both the first and the last argument, with the
            ' date range between them.
            dtCanBill = method.GetCancelledBill(Session("PHCode"), frmVal, toVal, Session("PHCode"))
            If dtCanBill.Rows.Count > 0 Then
                ' ToTable(True, "Head") yields one row per distinct Head value; these become the
                ' group headings.
                dtHead = dtCanBill.DefaultView.ToTable(True, "Head")

                findinghtmlcontent.AppendLine("<div id='divCancelledBill' style='height: 600px; overflow:hidden;'>")
                findinghtmlcontent.AppendLine("<table class='CommonTable' id='rpttblAdmissionRqstn' align='center' cellpadding='0' cellspacing='0' border='0'  style='width:100%; margin-top: 10px;'><thead>")
                findinghtmlcontent.AppendLine(" <tr>")
                findinghtmlcontent.AppendLine("<th width='2%' style='text-align:left; padding-left: 5px'>Sl#</th>")
                findinghtmlcontent.AppendLine("<th width='10%' style='text-align:left; padding-left: 5px'>Bill#</th>")
                findinghtmlcontent.AppendLine("<th width='10%' style='text-align:left; padding-left: 5px'>Type</th>")
                findinghtmlcontent.AppendLine("<th width='10%' style='text-align:left; padding-left: 5px'>Patient ID</th>")
                findinghtmlcontent.AppendLine("<th width='10%' style='text-align:left; padding-left: 5px'>Cancelled Date</th>")
                findinghtmlcontent.AppendLine("<th width='10%' style='text-align:left; padding-left: 5px'>User</th>")
                findinghtmlcontent.AppendLine("<th width='10%' style='text-align:left; text-align:right'>Amount</th></tr></thead>")
                'bind head
                For Each objheadR As DataRow In dtHead.Rows
                    findinghtmlcontent.AppendLine("<tr><td style='font-size:14px;  text-decoration: underline; font-weight:bold' colspan='7'>Type:" + Server.HtmlEncode(StrConv(objheadR("Head"), VbStrConv.ProperCase)) + "</td></tr>")
                    'Bind data based on head
                    For Each objBillDtls As DataRow In dtCanBill.Rows
                        If objBillDtls("Head") = objheadR("Head") Then
                            findinghtmlcontent.AppendLine("<tbody><tr style='font-weight:normal;'>")
                            ' count is not reset between groups, so numbering runs across the
                            ' whole report: groups of 3 and 2 bills are numbered 1–3 and 4–5.
                            count = count + 1
                            findinghtmlcontent.AppendLine(" <td style='width:2%; padding-left:1%'>" & count & "</td>")
                            findinghtmlcontent.AppendLine(" <td style='width: 10%; padding-left:1%'>" & HttpUtility.HtmlEncode(objBillDtls("Bill#")) & "</td>")
                            findinghtmlcontent.AppendLine(" <td style='width: 10%; padding-left:1%'>" & HttpUtility.HtmlEncode(objBillDtls("Type")) & "</td>")
                            findinghtmlcontent.AppendLine(" <td style='width: 10%; padding-left:1%'>" & HttpUtility.HtmlEncode(objBillDtls("Patient#")) & "</td>")
                            If objBillDtls("Date") = "00/00/0000" Then
                                findinghtmlcontent.AppendLine(" <td style='width: 10%; padding-left:1%'>00/00/0000</td>")
                            Else
                                findinghtmlcontent.AppendLine(" <td style='width: 10%; padding-left:1%'>" & objBillDtls("Date") & "</td>")
                            End If
                            findinghtmlcontent.AppendLine(" <td style='width: 10%; padding-left:1%'>" & HttpUtility.HtmlEncode(objBillDtls("User")) & "</td>")
                            findinghtmlcontent.AppendLine(" <td style='width: 10%; text-align:right'>" & objBillDtls("Amount") & "</td>")
                        End If
                    Next
                Next
                findinghtmlcontent.AppendLine("</tr></tbody></table>")
                findinghtmlcontent.AppendLine("</div>")
            Else
                ' An empty result produces a message instead of a table.
                findinghtmlcontent.AppendLine("<div align='center' style='font-weight:bold; font-size:18px; padding:20px'>No Cancelled Bills</div>")
            End If
            Return findinghtmlcontent.ToString
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' On failure a short message is returned in place of the table, so PrintCancelledBill
            ' still fills the [data] placeholder.
            Return "<div align='center' style='font-weight:bold; font-size:18px; padding:20px'>Cancelled Bills could not be read</div>"
        End Try
    End Function

End Class
