<?xml version="1.0" encoding="utf-8"?>
<!-- A form's design as the form block shows it, in its plainest form: the designed markup as it stands
     (its fields are already the form's inputs). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" />
  <xsl:template match="@*|node()">
    <xsl:copy><xsl:apply-templates select="@*|node()" /></xsl:copy>
  </xsl:template>
</xsl:stylesheet>
