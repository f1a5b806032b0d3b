<%@ WebService Language="VB" CodeBehind="Details.asmx.vb" Class="ZenlaNia.Details" %>
