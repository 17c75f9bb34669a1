<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Rpt_VentasGlobales.aspx.vb" Inherits="Rpt_GlobalesRensalix.ventas_globales" %>
<%@ Register Src="~/ctr_header.ascx" TagPrefix="uc" TagName="ctr_header" %>
<%@ Register Src="~/ctr_sidebar.ascx" TagPrefix="uc" TagName="ctr_sidebar" %>
<%@ Register Src="~/ctr_footer.ascx" TagPrefix="uc" TagName="ctr_footer" %>
<%@ Register Src="~/ctr_sidebar_right.ascx" TagPrefix="uc" TagName="ctr_sidebar_right" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Ventas Globales</title>
    <style>
        .label { color: #fff; border-radius: 3px; }
        .label-success { background: #5cb85c; }
        .label-warning { background: #f0ad4e; }
    </style>
</head>
<body>
    <form id="frm_rpt_vntsGlblID" runat="server">
        <uc:ctr_header ID="ctrheaderID" runat="server" />
        <uc:ctr_sidebar ID="ctrsidebarID" runat="server" />

        <section>
            <span id="lbl_formfechaID" runat="server"></span>
            Mes: <asp:DropDownList ID="lst_rptMesID" runat="server" AutoPostBack="true" />
        </section>

        <section id="pnl_vntglblxdiaID" runat="server">
            <h2>Ventas diarias de <span id="sp_MesDiarioIngsosID" runat="server"></span></h2>
            <asp:GridView ID="GrdVw_VentaxdiaID" runat="server" />
            Fecha: <asp:TextBox ID="datepickerID" runat="server" AutoPostBack="true" />
            Facturado: <input type="text" id="txt_factdiaID" runat="server" />
            Ingreso: <input type="text" id="txt_ingsodiaID" runat="server" />
            <asp:Button ID="btn_actvntdiaID" runat="server" Text="Guardar venta del día" />
        </section>

        <section>
            <h2>Totales <span id="lbl_Mes_Year_TotalID" runat="server"></span></h2>
            Facturado: <span id="sp_TotalFactdoID" runat="server">0</span>
            Ingresos: <span id="sp_TotalIngsoID" runat="server">0</span><br />
            Promedio diario facturado: <span id="sp_PmdioFactdoID" runat="server">0</span>
            Promedio diario ingresos: <span id="sp_PmdioIngsoID" runat="server">0</span><br />
            Proyección facturado: <span id="sp_ProycnFactdoID" runat="server">0</span>
            Proyección ingresos: <span id="sp_ProycnIngsoID" runat="server">0</span><br />
            Días hábiles: <span id="sp_diashblsID" runat="server">0</span>
            Días cobrados: <span id="sp_diasingrsID" runat="server">0</span>
        </section>

        <section>
            <h2>Ingresos <span id="lbl_ingrs_MesYearID" runat="server"></span></h2>
            Ingreso acumulado: <span id="sp_ingsoprymesID" runat="server">0</span>
            Proyección anual: <span id="sp_ingsopryanualID" runat="server">0</span><br />
            <span id="sp_ingsodeseadoID" runat="server">Ingreso deseado anual:</span>
            <asp:TextBox ID="txt_ingreso_dsdoyearID" runat="server" AutoPostBack="true" />
            Desviación: <span id="sp_desviacionID" runat="server">0</span> %
        </section>

        <section>
            <h2><span id="lbl_Gastos_MesYearID" runat="server">Gastos</span></h2>
            Gasto real acumulado: <span id="sp_GastoRlAcmldoID" runat="server">0</span>
            Utilidad: <span id="sp_GastoRlAcmldo_UtldID" runat="server">0</span> %<br />
            Gasto proyectado anual: <input type="text" id="txt_GastoPrydo_yearID" runat="server" />
            Utilidad: <span id="sp_GastoPrydo_UtldID" runat="server">0</span> %<br />
            Gasto con aporte deseado: <input type="text" id="txt_GastoApdo_IncmtoApdoID" runat="server" value="0" />
            Utilidad: <span id="sp_GastoApdo_IncmtoApdo_UtldID" runat="server">0</span> %<br />
            Gasto con incremento por aprobar: <span id="sp_GastoIncmtoxApbarID" runat="server">0</span>
            Utilidad: <span id="sp_GastoIncmtoxApbar_UtldID" runat="server">0</span>
            <span id="Span10" runat="server">%</span><br />
            Meses contabilizados: <span id="sp_MesesContID" runat="server">0</span>
            Gasto presupuestado aprobado: <span id="sp_GastoAcmldoResContbID" runat="server">0</span>
            Presupuesto restante por mes: <span id="sp_PmdioRestPptoID" runat="server">0</span>
            <span id="Span11" runat="server">por mes</span><br />
            Gasto real del mes: <asp:TextBox ID="txt_Gasto_RealID" runat="server" AutoPostBack="true" />
        </section>

        <section id="pnl_MesGridID" runat="server">
            <h2>Ventas por mes hasta <span id="sp_MesGridID" runat="server"></span></h2>
            <asp:GridView ID="Grdvw_ventasglblxmesID" runat="server" AutoGenerateColumns="false" OnRowCommand="Grdvw_ventasglblxmesID_RowCommand">
                <Columns>
                    <asp:BoundField DataField="id_vntagbmes" HeaderText="" />
                    <asp:BoundField DataField="str_Mes" HeaderText="Mes" />
                    <asp:BoundField DataField="dm_facturado" HeaderText="Facturado" />
                    <asp:BoundField DataField="dm_ingresos" HeaderText="Ingresos" />
                    <asp:BoundField DataField="dm_GastosReal" HeaderText="Gasto real" />
                    <asp:BoundField DataField="dm_Gastoppto" HeaderText="Gasto presupuestado" />
                    <asp:BoundField DataField="dm_utld_absoluto" HeaderText="Utilidad" />
                    <asp:BoundField DataField="dm_utld_relativoPct" HeaderText="Utilidad %" />
                    <asp:BoundField DataField="str_estatus" HeaderText="Estatus" />
                    <asp:ButtonField CommandName="btn_calcular" Text="Calcular" />
                    <asp:ButtonField CommandName="btn_view" Text="Vista rápida" />
                    <asp:ButtonField CommandName="btn_cerrar" Text="Cerrar" />
                </Columns>
            </asp:GridView>
            <asp:GridView ID="Grdvw_Total_vntsglblxmesID" runat="server" />
        </section>

        <section>
            <h2>Ingreso cobrado por día</h2>
            <canvas id="chart_ingresos" height="100"></canvas>
        </section>

        <uc:ctr_sidebar_right ID="ctrsidebar_rightID" runat="server" />
        <uc:ctr_footer ID="ctrfooterID" runat="server" />
    </form>
    <script src="node_modules/chart.js/dist/chart.umd.js"></script>
    <script>
        // Two arrays from the page method: day labels (in single quotes) and collected amounts.
        fetch('Rpt_VentasGlobales.aspx/getChartData', {
            method: 'POST',
            headers: { 'Content-Type': 'application/json; charset=utf-8' },
            body: JSON.stringify({ parameter1: document.getElementById('lst_rptMesID').value })
        }).then(function (response) { return response.json(); }).then(function (result) {
            if (result.d.length < 2) return;
            new Chart(document.getElementById('chart_ingresos'), {
                type: 'bar',
                data: {
                    labels: JSON.parse(result.d[0].replace(/'/g, '"')),
                    datasets: [{ label: 'Ingreso cobrado', data: JSON.parse(result.d[1]) }]
                }
            });
        });
    </script>
</body>
</html>
