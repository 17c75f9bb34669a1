<%@ Control Language="C#" AutoEventWireup="false" CodeBehind="ctr_sidebar_right.ascx.vb" Inherits="Rpt_GlobalesRensalix.ctr_sidebar_right" %>
<aside>Cifras en pesos.</aside>
