<%@ Application Language="C#" Inherits="THEMEPROCBS.Global_asax" %>
