<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="servtabela.aspx.vb" Inherits="garroTo.servtabela" %>
