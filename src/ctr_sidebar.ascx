<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="ctr_sidebar.ascx.vb" Inherits="Rpt_GlobalesRensalix.ctr_sidebar" %>
<nav><a href="Rpt_VentasGlobales.aspx">Ventas Globales</a></nav>
