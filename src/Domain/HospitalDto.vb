Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' A hospital record: what the report header shows and the number of decimals of its amounts.
    ''' </summary>
    Public Class HospitalDto
        Public Property HospitalName As String
        Public Property Address As String
        Public Property Phone As String
        Public Property HospitalDecimal As Decimal
    End Class
End Namespace
