<%@ Application Inherits="SurveyAdmin._Global" %>
