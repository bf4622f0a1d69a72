<?xml version="1.0" encoding="utf-8"?>
<!-- A list of catalog entries (ProductList control): each product with its image, price and link, and the pages of the list. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <div class="JallavikProductList" id="{controlId}">
      <xsl:if test="error = 'true'"><div class="error"><xsl:value-of select="errorMessage"/></div></xsl:if>
      <ul>
        <xsl:for-each select="products/product">
          <li>
            <xsl:if test="string(imageThumbnail) != ''"><img src="{imageThumbnail}" alt="{name}"/></xsl:if>
            <a href="{url}"><xsl:value-of select="name"/></a>
            <span class="price"><xsl:value-of select="listPrice"/></span>
          </li>
        </xsl:for-each>
      </ul>
      <xsl:if test="paging/enablePaging = 'true'">
        <p class="paging">
          <xsl:for-each select="paging/pages/page">
            <xsl:choose>
              <xsl:when test="selected = 'true'"><strong><xsl:value-of select="id"/></strong></xsl:when>
              <xsl:otherwise><span><xsl:value-of select="id"/></span></xsl:otherwise>
            </xsl:choose>
            <xsl:text> </xsl:text>
          </xsl:for-each>
        </p>
      </xsl:if>
    </div>
  </xsl:template>
</xsl:stylesheet>
