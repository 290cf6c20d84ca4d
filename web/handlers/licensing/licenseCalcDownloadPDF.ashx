<%@ WebHandler Language="VB" Class="licenseCalcDownloadPDF" %>
