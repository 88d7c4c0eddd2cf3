<%@ WebService Language="VB" CodeBehind="wsTracking.asmx.vb" Class="wsTracking.wsTracking" %>
