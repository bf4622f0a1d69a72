<?xml version="1.0" encoding="utf-8"?>
<!-- Cross-sell and up-sell products (Recommendation control): each recommended entry with its image, price and links. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <div class="JallavikRecommendation" id="{controlId}">
      <xsl:if test="recommendations/recommendation">
        <h4>
          <xsl:choose>
            <xsl:when test="recommendationType = 'UpSell'"><xsl:value-of select="resourceStrings/wantToUpgrade"/></xsl:when>
            <xsl:otherwise><xsl:value-of select="resourceStrings/youMightAlsoLike"/></xsl:otherwise>
          </xsl:choose>
        </h4>
        <ul>
          <xsl:for-each select="recommendations/recommendation">
            <li>
              <xsl:if test="string(imageThumbnail) != ''"><img src="{imageThumbnail}" alt="{title}"/></xsl:if>
              <a href="{productLink}"><xsl:value-of select="title"/></a>
              <span class="price"><xsl:value-of select="listPrice"/></span>
              <xsl:if test="string(addToCartLink) != ''"><a class="addToCart" href="{addToCartLink}"><xsl:value-of select="/root/resourceStrings/addToCart"/></a></xsl:if>
            </li>
          </xsl:for-each>
        </ul>
      </xsl:if>
    </div>
  </xsl:template>
</xsl:stylesheet>
