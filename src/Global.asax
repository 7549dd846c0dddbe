<%@ Application Language="VB" Codebehind="Global.asax.vb" Inherits="Prototype.Global_asax" %>
