<?xml version="1.0" encoding="utf-8"?>
<!-- The record forms of TabbedForm.aspx (screens wider than 1100 pixels): UniversalTabLayout.xsl with its own class. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="UniversalTabLayout.xsl"/>
  <xsl:variable name="FormClass" select="'tabbedForm tabbedForm900'"/>
</xsl:stylesheet>
