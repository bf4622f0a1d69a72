<?xml version="1.0" encoding="utf-8"?>
<!-- The checkout (Checkout control): its messages, the shopper's billing and shipping addresses, the order under review with its totals, and the placed order's confirmation. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <div class="JallavikCheckout" id="{controlId}">
      <xsl:for-each select="errorMessage[. != ''] | alertMessage[. != ''] | authorizationErrorMessage[. != ''] | cartValidationErrorMessage[. != '']">
        <div class="message"><xsl:value-of select="."/></div>
      </xsl:for-each>
      <xsl:choose>
        <xsl:when test="orderComplete = 'true'">
          <p class="orderComplete"><xsl:value-of select="//orderId"/><xsl:text> </xsl:text><xsl:value-of select="//orderTotal"/></p>
        </xsl:when>
        <xsl:otherwise>
          <xsl:apply-templates select="billingInfo | shippingInfo/shippingAddresses/shippingAddress[selected = 'true']"/>
          <xsl:for-each select="reviewOrderInfo">
            <table class="orderItems">
              <xsl:for-each select="orderItems/orderItem">
                <tr><td><xsl:value-of select="skuName"/></td><td><xsl:value-of select="quantity"/></td><td><xsl:value-of select="salePrice"/></td><td><xsl:value-of select="total"/></td></tr>
              </xsl:for-each>
            </table>
            <p class="totals"><xsl:value-of select="subTotal"/> + <xsl:value-of select="shipping"/> + <xsl:value-of select="tax"/> = <xsl:value-of select="total"/></p>
          </xsl:for-each>
        </xsl:otherwise>
      </xsl:choose>
    </div>
  </xsl:template>
  <xsl:template match="billingInfo | shippingAddress">
    <address class="{name()}">
      <xsl:value-of select="name"/><br/><xsl:value-of select="company"/><br/>
      <xsl:value-of select="address1 | addressLine1"/><br/><xsl:value-of select="city"/><xsl:text> </xsl:text><xsl:value-of select="postalCode"/><br/>
      <xsl:value-of select="country[not(*)]"/>
    </address>
  </xsl:template>
</xsl:stylesheet>
