<%@ WebService Language="VB" Class="Service" %>
