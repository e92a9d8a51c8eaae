<%@ Control Language="C#" Inherits="DotNetNuke.UI.UserControls.SectionHeadControl" %><%-- Stands in for DNN's section head. --%>
