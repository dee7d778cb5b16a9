<%@ Application Language="vb" Inherits="UsersOnline.Global_asax" %>
