<%@ Application Language="VB" Inherits="Global" %>
