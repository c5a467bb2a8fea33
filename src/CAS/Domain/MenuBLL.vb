Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Menu rights granted to users.
    ''' </summary>
    Public Class MenuBLL

        ''' <summary>
        ''' A CMENU_UNIQUEID row for each menu granted to the user in the hospital, module and menu
        ''' type. The user name and parent do not narrow the rows.
        ''' </summary>
        Public Function GetUserMenuData(ByVal hospital As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal parent As String) As DataTable
            Return GetDataTable("SELECT cmenu_uniqueid AS ""CMENU_UNIQUEID"" FROM user_menu " &
                                "WHERE ho_code = @p0 AND user_code = @p1 AND module = @p2 AND menu_type = @p3", hospital, userCode, moduleCode, menuType)
        End Function

    End Class

End Namespace
