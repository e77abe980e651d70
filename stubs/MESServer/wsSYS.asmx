<%-- Stand-in for the MES application server: the wsSYS web service (class in bin/MESServer.exe). --%>
<%@ WebService Language="VB" Class="MESServer.wsSYS, MESServer" %>
