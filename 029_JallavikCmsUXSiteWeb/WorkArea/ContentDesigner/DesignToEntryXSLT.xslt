<?xml version="1.0" encoding="utf-8"?>
<!-- A smart form's design turned into its data-entry stylesheet, in its plainest form: a stylesheet
     that writes the design's markup for any entry. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:out="urn:entry-stylesheet">
  <xsl:namespace-alias stylesheet-prefix="out" result-prefix="xsl" />
  <xsl:output method="xml" omit-xml-declaration="yes" />
  <xsl:template match="/">
    <out:stylesheet version="1.0">
      <out:output method="html" omit-xml-declaration="yes" />
      <out:template match="/"><xsl:copy-of select="node()" /></out:template>
    </out:stylesheet>
  </xsl:template>
</xsl:stylesheet>
