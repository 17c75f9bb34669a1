Option Strict On
Option Explicit On


Partial Public Class ventas_globales

    '''<summary>
    '''frm_rpt_vntsGlblID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frm_rpt_vntsGlblID As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ctrheaderID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctrheaderID As ctr_header

    '''<summary>
    '''ctrsidebarID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctrsidebarID As ctr_sidebar

    '''<summary>
    '''lbl_Mes_Year_TotalID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_Mes_Year_TotalID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_TotalFactdoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_TotalFactdoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_TotalIngsoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_TotalIngsoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_PmdioFactdoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_PmdioFactdoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_PmdioIngsoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_PmdioIngsoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_ProycnFactdoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_ProycnFactdoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_ProycnIngsoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_ProycnIngsoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_ingrs_MesYearID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_ingrs_MesYearID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_ingsoprymesID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_ingsoprymesID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_ingsopryanualID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_ingsopryanualID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_ingsodeseadoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_ingsodeseadoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txt_ingreso_dsdoyearID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_ingreso_dsdoyearID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''sp_desviacionID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_desviacionID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lbl_Gastos_MesYearID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_Gastos_MesYearID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_GastoRlAcmldoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_GastoRlAcmldoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_GastoRlAcmldo_UtldID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_GastoRlAcmldo_UtldID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txt_GastoPrydo_yearID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_GastoPrydo_yearID As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''sp_GastoPrydo_UtldID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_GastoPrydo_UtldID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txt_GastoApdo_IncmtoApdoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_GastoApdo_IncmtoApdoID As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''sp_GastoApdo_IncmtoApdo_UtldID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_GastoApdo_IncmtoApdo_UtldID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_GastoIncmtoxApbarID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_GastoIncmtoxApbarID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_GastoIncmtoxApbar_UtldID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_GastoIncmtoxApbar_UtldID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Span10 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Span10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Span11 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Span11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_MesDiarioIngsosID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_MesDiarioIngsosID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''GrdVw_VentaxdiaID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GrdVw_VentaxdiaID As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''lbl_formfechaID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_formfechaID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lst_rptMesID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lst_rptMesID As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''pnl_vntglblxdiaID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_vntglblxdiaID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''datepickerID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents datepickerID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_factdiaID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_factdiaID As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txt_ingsodiaID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_ingsodiaID As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btn_actvntdiaID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_actvntdiaID As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''sp_MesesContID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_MesesContID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_GastoAcmldoResContbID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_GastoAcmldoResContbID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_PmdioRestPptoID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_PmdioRestPptoID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txt_Gasto_RealID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_Gasto_RealID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''sp_diashblsID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_diashblsID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_diasingrsID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_diasingrsID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnl_MesGridID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_MesGridID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''sp_MesGridID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sp_MesGridID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Grdvw_ventasglblxmesID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Grdvw_ventasglblxmesID As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''Grdvw_Total_vntsglblxmesID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Grdvw_Total_vntsglblxmesID As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''ctrfooterID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctrfooterID As ctr_footer

    '''<summary>
    '''ctrsidebar_rightID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctrsidebar_rightID As ctr_sidebar_right
End Class
