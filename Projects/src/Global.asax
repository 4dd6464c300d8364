<%@ Application Language="vb" Inherits="Projects.Global" %>
