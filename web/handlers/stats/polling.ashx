<%@ WebHandler Language="VB" Class="polling" %>
