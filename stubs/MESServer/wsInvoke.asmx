<%-- Stand-in for the MES application server: the wsInvoke web service (class in bin/MESServer.exe). --%>
<%@ WebService Language="VB" Class="MESServer.wsInvoke, MESServer" %>
