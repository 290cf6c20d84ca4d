<%@ WebHandler Language="VB" Class="removeUploadedFile" %>
