<%@ WebHandler Language="VB" CodeBehind="JSON.ashx.vb" Class="iEventAttendance.JSON" %>
