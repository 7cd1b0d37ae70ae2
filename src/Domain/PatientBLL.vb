Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        ''' <summary>
        ''' A patient number typed in short, its digits alone (e.g. "3"), becomes the patient number
        ''' with the same digits (e.g. "PT000003"); anything else is kept, in capitals.
        ''' </summary>
        Public Function PatientNumberConvert(ByVal typed As String) As String
            typed = typed.Trim().ToUpper()
            If typed = "" OrElse Not typed.All(AddressOf Char.IsDigit) Then Return typed
            Dim found As Object = DataAccess.GetScalar("SELECT pt_no FROM patient WHERE ltrim(regexp_replace(pt_no, '\D', '', 'g'), '0') = ltrim(@p0, '0') ORDER BY pt_no LIMIT 1", typed)
            Return If(found Is Nothing, typed, found.ToString())
        End Function

        ''' <summary>The patient; with visitType "IP", one row for each of the patient's admissions, the latest first.</summary>
        Public Function GetPatientById(ByVal ptNo As String, ByVal visitType As String, ByVal opNo As String, ByVal mobile As String, ByVal name As String) As DataTable
            Dim sql As String = "SELECT p.pt_no, p.ptc_ptname, p.ptc_crlimitptno, p.sa_code AS salutationcode, p.firstname, p.ptc_inhouse, " &
                                "p.ptcode, p.ptc_sex, p.ptc_loadd1, p.ptc_loadd2, p.ptn_yearage, p.ptn_monthage, p.ptn_dayage"
            If visitType = "IP" Then
                Return DataAccess.GetTable(sql & ", a.ip_no, a.admitdate, a.ddate, a.do_code AS doccode FROM patient p " &
                                           "JOIN admission a ON a.pt_no = p.pt_no WHERE p.pt_no = @p0 ORDER BY a.admitdate DESC", ptNo)
            End If
            Return DataAccess.GetTable(sql & " FROM patient p WHERE p.pt_no = @p0", ptNo)
        End Function

    End Class

End Namespace
