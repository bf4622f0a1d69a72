<?xml version="1.0" encoding="utf-8"?>
<!-- A smart form's package unpacked to its design, in its plainest form: the design element the
     package holds (the whole package when it holds none). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" omit-xml-declaration="yes" />
  <xsl:template match="/">
    <xsl:choose>
      <xsl:when test="//*[local-name()='Design']"><xsl:copy-of select="(//*[local-name()='Design'])[1]/node()" /></xsl:when>
      <xsl:otherwise><xsl:copy-of select="node()" /></xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
