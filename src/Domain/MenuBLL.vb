Namespace Cylaza.Mediware.CAS.Domain

    Public Class MenuBLL

        ''' <summary>The rights (CMENU_UNIQUEID) the user holds in the module.</summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String,
                                        ByVal moduleCode As String, ByVal menuType As String, ByVal parentMenu As String) As DataTable
            ' Returns one row for each right the user holds in the module at this hospital. A user
            ' with no rights gets an empty table, and duplicate user_menu rows come back as they
            ' are.
            Return DataAccess.GetTable("SELECT cmenu_uniqueid FROM user_menu WHERE mhc_code = @p0 AND us_code = @p1 AND module = @p2",
                                       hoCode, userCode, moduleCode)
        End Function

    End Class

End Namespace
