<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="ctr_footer.ascx.vb" Inherits="Rpt_GlobalesRensalix.ctr_footer" %>
<footer>Rensalix - Reporte de Ventas Globales</footer>
