<%@ WebService Class="EasyColl.intelliws" %>
