<%@ WebService Language="VB" CodeBehind="MaterialData.asmx.vb" Class="ZenlaNia.MaterialData" %>
