<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebApplication2.redirect" %>
