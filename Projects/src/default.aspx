<%@ Page Language="vb" AutoEventWireup="false" Inherits="Projects.DefaultForm" %>
