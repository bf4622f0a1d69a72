<?xml version="1.0" encoding="utf-8"?>
<!-- Forum posts (Forum control): copies the posted markup, making links and images that start at the site root absolute with baseURL. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" omit-xml-declaration="yes" indent="no"/>
  <xsl:param name="baseURL" select="''"/>
  <xsl:template match="@href[starts-with(., '/')] | @src[starts-with(., '/')]">
    <xsl:attribute name="{name()}"><xsl:value-of select="concat($baseURL, .)"/></xsl:attribute>
  </xsl:template>
  <xsl:template match="@* | node()">
    <xsl:copy><xsl:apply-templates select="@* | node()"/></xsl:copy>
  </xsl:template>
</xsl:stylesheet>
