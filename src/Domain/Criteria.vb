Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' The criteria of a retrieve; an empty one selects every record.
    ''' </summary>
    Public Class Criteria
    End Class
End Namespace
