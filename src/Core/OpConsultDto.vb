Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Created by the print page's hospital header and not used further.</summary>
    Public Class OpConsultDto
    End Class

End Namespace
