<%@ WebHandler Language="VB" Class="licenseCalcHardCopies" %>
