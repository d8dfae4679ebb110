<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ServCRM_comanda.aspx.vb" Inherits="garroTo.servcomanda" %>
