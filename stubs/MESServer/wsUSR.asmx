<%-- Stand-in for the MES application server: the wsUSR web service (class in bin/MESServer.exe). --%>
<%@ WebService Language="VB" Class="MESServer.wsUSR, MESServer" %>
