<%@ Control Language="C#" Inherits="DotNetNuke.UI.UserControls.LabelControl" %><%-- Stands in for DNN's label control. --%>
