<?xml version="1.0" encoding="utf-8"?>
<!-- Forum posts (Forum control): drops scripts, event handler attributes and javascript: links from the posted markup. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="script | @*[starts-with(translate(name(), 'ON', 'on'), 'on')] | @href[starts-with(translate(normalize-space(.), 'JAVSCRIPT', 'javscript'), 'javascript:')]"/>
  <xsl:template match="@* | node()">
    <xsl:copy><xsl:apply-templates select="@* | node()"/></xsl:copy>
  </xsl:template>
</xsl:stylesheet>
