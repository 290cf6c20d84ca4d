<%@ WebHandler Language="VB" Class="licCalc2023_genPDF" %>
