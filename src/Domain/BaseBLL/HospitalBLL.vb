Namespace Cylaza.Mediware.CAS.Domain.BaseBLL
    ''' <summary>
    ''' Reads the hospital records.
    ''' </summary>
    Public Class HospitalBLL
        ''' <summary>
        ''' Returns every hospital row, lowest HospitalId first, since HospitalInformation reads
        ''' index 0; the criteria is not read. With no rows the list is empty, so that index throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim table As New DataTable()
            Dim adapter As New NpgsqlDataAdapter("SELECT HospitalName, Address, Phone, HospitalDecimal FROM Hospital ORDER BY HospitalId", ConfigurationManager.ConnectionStrings("Pharmacy").ConnectionString)
            adapter.Fill(table)
            Return table.Rows.Cast(Of DataRow)().Select(Function(row) New HospitalDto With {.HospitalName = row("HospitalName"), .Address = row("Address"), .Phone = row("Phone"), .HospitalDecimal = row("HospitalDecimal")}).ToList()
        End Function
    End Class
End Namespace
