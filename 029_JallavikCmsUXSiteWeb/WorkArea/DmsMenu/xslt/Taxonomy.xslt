<?xml version="1.0" encoding="utf-8"?>
<!-- The taxonomy menu is laid out as the work area's. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="Workarea.xslt" />
</xsl:stylesheet>
