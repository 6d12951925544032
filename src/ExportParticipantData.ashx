<%@ WebHandler Language="VB" CodeBehind="ExportParticipantData.ashx.vb" Class="iEventAttendance.ExportParticipantData" %>
