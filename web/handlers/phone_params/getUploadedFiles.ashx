<%@ WebHandler Language="VB" Class="getUploadedFiles" %>
