<%@ WebHandler Language="VB" Class="statsAllDEV" %>
