<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="ImageStream.aspx.vb" Inherits="FacialRecognition.ImageStream" ContentType="image/jpeg" EnableViewState="false" %>
