<%@ Application Inherits="FacialRecognition.Global_asax" Language="C#" %>
