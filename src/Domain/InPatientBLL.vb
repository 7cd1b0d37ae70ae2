Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatientBLL

        Public Function GetInPatientInfo(ByVal ipNo As String) As DataTable
            ' The inner join leaves out an admission whose patient row is missing, so the caller
            ' gets no rows rather than blank patient fields.
            Return DataAccess.GetTable("SELECT a.pt_no, a.admitdate, p.ptc_sex AS sex, p.ptn_yearage AS yearage, p.ptn_monthage AS monthage, " &
                                       "p.ptn_dayage AS dayage, p.ptc_ptname AS patientname, a.nursing_station AS nursingstation, " &
                                       "a.room_type AS roomtype, a.rmc_desc, a.bd_no AS bedno " &
                                       "FROM admission a JOIN patient p ON p.pt_no = a.pt_no WHERE a.ip_no = @p0", ipNo)
        End Function

        Public Function GetPatientBedInfoById(ByVal ipNo As String, ByVal bedCode As String) As DataTable
            ' The inner join on doctor gives no row when the admission's doctor code has no doctor
            ' row.
            Return DataAccess.GetTable("SELECT a.bd_code AS bedcode, d.do_name AS doctor_name, a.ipc_taxreq " &
                                       "FROM admission a JOIN doctor d ON d.do_code = a.do_code WHERE a.ip_no = @p0", ipNo)
        End Function

    End Class

End Namespace
