<%@ Page Language="VB" AutoEventWireup="true" CodeBehind="ewlookup.aspx.vb" Inherits="ewlookup" CodePage="65001" %>
