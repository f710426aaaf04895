<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="TabbedForm.aspx.vb" Inherits="FacialRecognition.TabbedForm" EnableViewState="false" %>
