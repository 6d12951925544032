<%@ WebHandler Language="VB" CodeBehind="InitModule.ashx.vb" Class="iEventAttendance.InitModule" %>
