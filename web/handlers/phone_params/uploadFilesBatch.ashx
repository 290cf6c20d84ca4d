<%@ WebHandler Language="VB" Class="uploadFilesBatch" %>
