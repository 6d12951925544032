<%@ WebHandler Language="VB" CodeBehind="JSON_DK.ashx.vb" Class="iEventAttendance.JSON_DK" %>
