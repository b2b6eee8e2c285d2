Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Reads the hospital's header details that the prints show above their content.
    ''' </summary>
    Public Class HospitalBLL

        ''' <summary>The hospital's name, address lines, phone and e-mail.</summary>
        Public Function RetrieveAsDt() As DataTable
            ' There is no WHERE clause, so every HOSPITAL row comes back; the test base keeps the
            ' table to one row by deleting it before inserting.
            Return GetDataTable("SELECT HOC_NAME AS HospitalName, HOC_ADDRESS1 AS HospitalAddress1, HOC_ADDRESS2 AS HospitalAddress2, " &
                                "HOC_ADDRESS3 AS HospitalAddress3, HOC_ADDRESS4 AS HospitalAddress4, HOC_PHONE AS HospitalPhone, " &
                                "HOC_EMAIL AS HospitalEmail FROM HOSPITAL")
        End Function

    End Class

End Namespace
