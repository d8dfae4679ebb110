<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="magcomboService.aspx.vb" Inherits="garroTo.MagComboService" %>
