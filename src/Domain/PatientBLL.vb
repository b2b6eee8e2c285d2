Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Created by the print page's hospital header and not used further.</summary>
    Public Class PatientBLL
    End Class

End Namespace
