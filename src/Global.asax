<%@ Application Language="vb" Inherits="AppGlobal" %>
