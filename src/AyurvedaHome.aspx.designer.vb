Partial Public Class AV_AyurvedaHome

    '''<summary>
    '''txtSelectedDate control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSelectedDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''chkSelectAllMachines control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSelectAllMachines As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''grdMachines control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdMachines As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''cmbNoMachines control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cmbNoMachines As Global.System.Web.UI.HtmlControls.HtmlSelect

End Class
