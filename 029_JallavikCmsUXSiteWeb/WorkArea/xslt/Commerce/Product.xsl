<?xml version="1.0" encoding="utf-8"?>
<!-- One catalog entry (Product control): title, image, prices, stock and description, and the link that adds it to the cart. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <div class="JallavikProduct" id="{clientId}">
      <xsl:if test="itemIsNull != 'true'">
        <h2><xsl:value-of select="title"/></h2>
        <xsl:if test="string(imageThumbnail) != string(sitePath)"><img src="{image}" alt="{title}"/></xsl:if>
        <p class="sku"><xsl:value-of select="sku"/></p>
        <p class="price"><xsl:value-of select="salePrice"/></p>
        <div class="summary"><xsl:value-of select="summary" disable-output-escaping="yes"/></div>
        <xsl:if test="enableAddToCart = 'true'"><a class="addToCart" href="{templateCart}?product={id}">Add to cart</a></xsl:if>
      </xsl:if>
    </div>
  </xsl:template>
</xsl:stylesheet>
