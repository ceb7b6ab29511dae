<%@ Page Language="C#" AutoEventWireup="false" Inherits="DnnHost.RunSchedulePage" %>
<%-- Stand-in for DNN's scheduler "Run Now" (code: ../Scheduler.cs): RunSchedule.aspx?id=N runs schedule N. --%>
