Namespace Cylaza.Mediware.CAS.Domain.BaseBLL
    ''' <summary>
    ''' Reads the pharmacy's bills.
    ''' </summary>
    Public Class PharmacyBLL
        ''' <summary>
        ''' The cancelled bills of the pharmacy phCode dated from fromDate to toDate, in the columns of the
        ''' report; Date is the cancelled date, 00/00/0000 where the bill holds none. The page passes its
        ''' pharmacy code again as loginPhCode.
        ''' </summary>
        Public Function GetCancelledBill(ByVal phCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal loginPhCode As String) As DataTable
            Dim bills As New DataTable()
            Dim adapter As New NpgsqlDataAdapter("SELECT Head AS ""Head"", BillNo AS ""Bill#"", BillType AS ""Type"", PatientNo AS ""Patient#"", COALESCE(TO_CHAR(CancelledDate, 'DD/MM/YYYY'), '00/00/0000') AS ""Date"", CancelledBy AS ""User"", Amount AS ""Amount"" FROM PharmacyBill WHERE Cancelled AND PHCode = @PHCode AND BillDate BETWEEN @FromDate AND @ToDate ORDER BY BillDate, BillNo", ConfigurationManager.ConnectionStrings("Pharmacy").ConnectionString)
            adapter.SelectCommand.Parameters.AddWithValue("PHCode", If(CObj(phCode), DBNull.Value))
            adapter.SelectCommand.Parameters.AddWithValue("FromDate", fromDate)
            adapter.SelectCommand.Parameters.AddWithValue("ToDate", toDate)
            adapter.Fill(bills)
            Return bills
        End Function
    End Class
End Namespace
