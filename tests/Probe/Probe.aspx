<%@ Page Inherits="Probe" %>
