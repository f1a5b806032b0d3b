<%@ WebService Language="VB" CodeBehind="ProductInfo.asmx.vb" Class="ZenlaNia.ProductInfo" %>
