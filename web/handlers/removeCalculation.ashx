<%@ WebHandler Language="VB" Class="removeCalculation" %>
