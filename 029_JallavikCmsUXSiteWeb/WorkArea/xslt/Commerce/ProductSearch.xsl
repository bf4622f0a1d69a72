<?xml version="1.0" encoding="utf-8"?>
<!-- Product search results (ProductSearch control): the count, each product found with its SKU and prices, or the advice when nothing matched. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <div class="JallavikProductSearch">
      <xsl:choose>
        <xsl:when test="searchResults/searchResult">
          <p class="count"><xsl:value-of select="totalCount"/></p>
          <ul>
            <xsl:for-each select="searchResults/searchResult">
              <li>
                <a href="{quickLink}"><xsl:value-of select="title"/></a>
                <span class="sku"><xsl:value-of select="skuNumber"/></span>
                <span class="price"><xsl:value-of select="salePrice"/></span>
                <div class="description"><xsl:value-of select="description"/></div>
              </li>
            </xsl:for-each>
          </ul>
        </xsl:when>
        <xsl:when test="string(searchText) != ''"><p class="noResults"><xsl:value-of select="resourceStrings/searchDidNotMatchAnyProducts"/></p></xsl:when>
      </xsl:choose>
    </div>
  </xsl:template>
</xsl:stylesheet>
