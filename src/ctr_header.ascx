<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="ctr_header.ascx.vb" Inherits="Rpt_GlobalesRensalix.ctr_header" %>
<header><h1>Reporte de Ventas Globales</h1></header>
