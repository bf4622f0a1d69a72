<?xml version="1.0" encoding="utf-8"?>
<!-- The currency picker (CurrencySelect control): a list of the site's active currencies with the shopper's currency selected. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <div class="JallavikCurrencySelect">
      <label for="{controlId}_currency"><xsl:value-of select="resourceStrings/selectYourCurrency"/></label>
      <select id="{controlId}_currency" name="{controlId}_currency">
        <xsl:for-each select="currencyList/currency[Enabled = 'true']">
          <option value="{Id}">
            <xsl:if test="selected = 'true'"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if>
            <xsl:value-of select="AlphaIsoCode"/> - <xsl:value-of select="Name"/>
          </option>
        </xsl:for-each>
      </select>
    </div>
  </xsl:template>
</xsl:stylesheet>
