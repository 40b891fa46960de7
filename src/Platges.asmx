<%@ WebService Language="VB" Class="ServicioWebSOAP.ServicioPlatges" %>
