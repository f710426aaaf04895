<%@ WebService Language="C#" CodeBehind="ProbeInsert.asmx.vb" Class="FacialRecognition.ProbeInsert" %>
