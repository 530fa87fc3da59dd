<%@ Application Codebehind="global.asax.cs" Inherits="DataCheck.Global" %>
