<%@ WebService Language="VB" CodeBehind="OrderHistory.asmx.vb" Class="ZenlaNia.OrderHistory" %>
