<%@ WebHandler Language="VB" Class="statsDEV" %>
