<%@ Application Language="C#" Inherits="ReplaceHtmlVB.Global" %>
