<%@ WebService Language="VB" CodeBehind="SupplierData.asmx.vb" Class="ZenlaNia.SupplierData" %>
