<%@ WebService Language="VB" CodeBehind="EmployeeData.asmx.vb" Class="ZenlaNia.EmployeeData" %>
