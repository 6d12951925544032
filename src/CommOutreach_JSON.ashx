<%@ WebHandler Language="VB" CodeBehind="CommOutreach_JSON.ashx.vb" Class="iEventAttendance.CommOutreach_JSON" %>
