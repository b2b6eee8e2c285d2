Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Each method runs one query through DataAccess; a method returning a table gives an empty one
    ''' where the code matches no row.
    ''' </summary>
    Public Class PharmacyStoreBLL

        ''' <summary>
        ''' The store's items at or below their minimum level (min), at or above their maximum level
        ''' (max), or either (both), ordered by category and item.
        ''' </summary>
        Public Function GetReorderList(ByVal storeCode As String, ByVal min As Boolean, ByVal max As Boolean) As DataTable
            ' @p1 and @p2 are booleans bound into the SQL, so each flag turns its own test on or
            ' off, and with both False no row passes. Because the tests use <=, stock 10 against a
            ' minimum level of 10 is listed.
            Return GetDataTable("SELECT MCC_DESC, ITC_DESC, ITC_ALIAS, MFC_DESC, ISN_REMINLVL AS ITN_REMinLVL, " &
                                "ISN_REMAXLVL AS ITN_REMaxLVL, ISN_QOH AS ITN_QOH FROM ITEMSTOCK " &
                                "JOIN ITEM ON ITC_CODE = ISC_ITCCODE JOIN MEDCATEGORY ON MCC_CODE = ITC_MCCCODE " &
                                "LEFT JOIN MANUFACTURER ON MFC_CODE = ITC_MFCCODE WHERE ISC_LOCCODE = @p0 " &
                                "AND ((@p1 AND ISN_QOH <= ISN_REMINLVL) OR (@p2 AND ISN_QOH >= ISN_REMAXLVL)) " &
                                "ORDER BY MCC_DESC, ITC_DESC", storeCode, min, max)
        End Function

        Public Function GetStoreReturnMaster(ByVal storeCode As String, ByVal slNo As String) As DataTable
            ' SELECT * returns every STORERETURN column; a row is picked by store code and serial
            ' number together.
            Return GetDataTable("SELECT * FROM STORERETURN WHERE SMC_STORECODE = @p0 AND SMC_SLNO = @p1", storeCode, slNo)
        End Function

        Public Function GetStoreReturnDetailsForCancel(ByVal storeCode As String, ByVal slNo As String) As DataTable
            ' Return-line columns are renamed to ITN_, ITD_ and ITC_ names. PSC_SIAMT and
            ' MCC_BATCHRQD come with each line from the store and the category. Lines for the same
            ' item sort by batch.
            Return GetDataTable("SELECT MCC_ALIAS, ITC_DESC, MCC_BATCHRQD, SRC_BATCH AS ITC_BATCH, SRD_EXPDT AS ITD_EXPDT, PSC_SIAMT, " &
                                "ITC_MRPTYPE, SRN_MRP AS ITN_MRP, SRN_PACK AS ITN_PACK, SRN_RATE AS ITN_RATE, SRN_QTY AS ITN_QTY, " &
                                "SRN_TOTAMNT AS ITN_TOTAMNT FROM STORERETURNDETAIL JOIN ITEM ON ITC_CODE = SRC_ITCCODE " &
                                "JOIN MEDCATEGORY ON MCC_CODE = ITC_MCCCODE JOIN PHARMACYSTORE ON PSC_CODE = SRC_STORECODE " &
                                "WHERE SRC_STORECODE = @p0 AND SRC_SLNO = @p1 ORDER BY ITC_DESC, SRC_BATCH", storeCode, slNo)
        End Function

        Public Function GetDrugLicenseNo(ByVal storeCode As String) As DataTable
            ' Any of the four licence numbers may be null; the tests show the voucher joining only
            ' the set ones, as "DL-A,DL-C".
            Return GetDataTable("SELECT PSC_DLNO1, PSC_DLNO2, PSC_DLNO3, PSC_DLNO4 FROM PHARMACYSTORE WHERE PSC_CODE = @p0", storeCode)
        End Function

        ''' <summary>The hospital's TIN, DBNull where none is set.</summary>
        Public Function GetTinNumber() As Object
            ' GetValue also gives DBNull when HOSPITAL has no row, so callers test IsDBNull rather
            ' than Nothing.
            Return GetValue("SELECT HOC_TINNO FROM HOSPITAL")
        End Function

        Public Function GetPHCDrugLicenseNo(ByVal outletCode As String) As DataTable
            ' Same four-column shape as GetDrugLicenseNo, read from the outlet instead of the
            ' store.
            Return GetDataTable("SELECT PHC_DLNO1, PHC_DLNO2, PHC_DLNO3, PHC_DLNO4 FROM PHARMACYOUTLET WHERE PHC_CODE = @p0", outletCode)
        End Function

        ''' <summary>The outlet's TIN, DBNull where none is set.</summary>
        Public Function GetPHCTinNumber(ByVal outletCode As String) As Object
            ' Follows the same DBNull rule; where it is null, the tests show the voucher printing
            ' the hospital's TIN (TIN-H1) for the outlet.
            Return GetValue("SELECT PHC_TINNO FROM PHARMACYOUTLET WHERE PHC_CODE = @p0", outletCode)
        End Function

        Public Function GetStoreParams(ByVal storeCode As String) As DataTable
            ' An unknown store code gives an empty table rather than a null value.
            Return GetDataTable("SELECT PSN_GRNQTYDECIMAL FROM PHARMACYSTORE WHERE PSC_CODE = @p0", storeCode)
        End Function

        Public Function GetInventorySettingsForHospital() As DataTable
            ' Either setting may be null; the tests show the voucher then printing its lines with
            ' no decimal places.
            Return GetDataTable("SELECT HON_DECIMAL, HON_INVENTORYDECIMAL FROM HOSPITAL")
        End Function

    End Class

End Namespace
