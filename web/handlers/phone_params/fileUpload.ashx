<%@ WebHandler Language="VB" Class="fileUpload" %>
