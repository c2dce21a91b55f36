Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' The menus that users have
    ''' </summary>
    Public Class MenuBLL
        ''' <summary>
        ''' the user's menu entries of that hospital and module whose type and parent codes are the ones given
        ''' </summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String,
                                        ByVal moduleCode As String, ByVal menuType As String, ByVal parent As String) As DataTable
            Return DBHelper.GetDataTable("SELECT M.CMENU_UNIQUEID, M.CMENU_NAME FROM cmenu M JOIN usermenu U ON U.cmenu_uniqueid = M.cmenu_uniqueid " &
                "WHERE M.ho_code = @p0 AND U.user_code = @p1 AND M.cmenu_module = @p2 AND M.cmenu_type = @p3 AND M.cmenu_parent = @p4",
                hoCode, userCode, moduleCode, menuType, parent)
        End Function
    End Class
End Namespace
