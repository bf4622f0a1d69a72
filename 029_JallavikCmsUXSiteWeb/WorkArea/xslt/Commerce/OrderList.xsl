<?xml version="1.0" encoding="utf-8"?>
<!-- A customer's orders (OrderList control): the list of orders with date, status and total, or one order's lines and totals. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <div class="JallavikOrderList" id="{controlId}">
      <xsl:if test="error = 'true'"><div class="error"><xsl:value-of select="errorMessage"/></div></xsl:if>
      <xsl:for-each select="orderList/order">
        <div class="order">
          <p><a href="{orderLink}"><xsl:value-of select="id"/></a><xsl:text> </xsl:text><xsl:value-of select="dateCreated"/><xsl:text> </xsl:text><xsl:value-of select="status"/><xsl:text> </xsl:text><xsl:value-of select="orderTotal"/></p>
          <xsl:if test="parts/part/lines/line">
            <table>
              <xsl:for-each select="parts/part/lines/line">
                <tr><td><xsl:value-of select="productName"/></td><td><xsl:value-of select="quantity"/></td><td><xsl:value-of select="priceEach"/></td><td><xsl:value-of select="priceTotal"/></td></tr>
              </xsl:for-each>
            </table>
          </xsl:if>
        </div>
      </xsl:for-each>
      <xsl:if test="paging/enablePagingPrevious = 'true'"><a href="{paging/previousPageLink}">&lt;</a><xsl:text> </xsl:text></xsl:if>
      <xsl:if test="paging/enablePagingNext = 'true'"><a href="{paging/nextPageLink}">&gt;</a></xsl:if>
    </div>
  </xsl:template>
</xsl:stylesheet>
