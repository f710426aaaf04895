<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Report.aspx.vb" Inherits="FacialRecognition.Report" %>
