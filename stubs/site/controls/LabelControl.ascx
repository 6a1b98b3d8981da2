<%@ Control Language="vb" %>
<%-- Stand-in for the portal's label control, which SimpleFeedback.ascx registers. --%>
