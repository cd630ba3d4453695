<?xml version="1.0" encoding="utf-8"?>
<!-- Office 2010 Silver: style library of the add-in's panes (App_CommonPath(Styles), AddinModule.GetColorScheme); no styles of its own -->
<styleLibrary />
