<%@ WebHandler Language="VB" CodeBehind="AssimilationListingHandler.vb" Class="iEventAttendance.AssimilationListingHandler" %>
