Namespace Cylaza.Mediware.CAS.Domain

    Public Class IndentPreparationBLL

        ''' <summary>
        ''' The indent's lines with the stock on hand in the indenting outlet (DQOH), in the whole
        ''' hospital (ITN_QOH) and in the store (StoreQOH), each null where there is no stock row.
        ''' </summary>
        Public Function GetIndentPrintDetails(ByVal incCode As String) As DataTable
            Return GetDataTable("SELECT MCC_ALIAS, ITC_DESC, UNC_ALIAS, IDN_QTY AS INN_QTY, ITN_LPRATE, IND_DATE, USC_NAME, " &
                                "(SELECT SUM(ISN_QOH) FROM ITEMSTOCK WHERE ISC_ITCCODE = ITC_CODE AND ISC_LOCCODE = INC_OUTLETCODE) AS DQOH, " &
                                "(SELECT SUM(ISN_QOH) FROM ITEMSTOCK WHERE ISC_ITCCODE = ITC_CODE) AS ITN_QOH, " &
                                "(SELECT SUM(ISN_QOH) FROM ITEMSTOCK WHERE ISC_ITCCODE = ITC_CODE AND ISC_LOCCODE = INC_STORECODE) AS StoreQOH " &
                                "FROM INDENTDETAIL JOIN INDENT ON INC_CODE = IDC_INCCODE JOIN ITEM ON ITC_CODE = IDC_ITCCODE " &
                                "JOIN MEDCATEGORY ON MCC_CODE = ITC_MCCCODE LEFT JOIN UNIT ON UNC_CODE = ITC_UNCCODE " &
                                "LEFT JOIN USERS ON USC_CODE = INC_USCCODE WHERE IDC_INCCODE = @p0 ORDER BY ITC_DESC", incCode)
        End Function

    End Class

End Namespace
