<%@ WebHandler Language="VB" CodeBehind="ExportEventData.ashx.vb" Class="iEventAttendance.ExportEventData" %>
