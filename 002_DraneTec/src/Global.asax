<%@ Application Inherits="DraneTec.Global" %>
