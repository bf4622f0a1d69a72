<?xml version="1.0" encoding="utf-8"?>
<!-- The shopping cart (Cart control): its items with prices and totals, its coupons, the subtotal, and links to go on shopping and to check out. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/">
    <xsl:variable name="cart" select="//cart"/>
    <div class="JallavikCart" id="{//controlId}">
      <xsl:if test="$cart/error = 'true'"><div class="JallavikCartError"><xsl:value-of select="$cart/errorMessage"/></div></xsl:if>
      <xsl:if test="$cart/warning = 'true'"><div class="JallavikCartWarning"><xsl:value-of select="$cart/warningMessage"/></div></xsl:if>
      <xsl:choose>
        <xsl:when test="not($cart//cartItem)"><p class="JallavikCartEmpty">Your cart is empty.</p></xsl:when>
        <xsl:otherwise>
          <table class="JallavikCartItems">
            <thead><tr><th>Item</th><th>SKU</th><th>Quantity</th><th>Price</th><th>Total</th></tr></thead>
            <tbody>
              <xsl:for-each select="$cart//cartItem">
                <tr class="{substring('odd', 1, 3 * (oddRow = 'true'))}">
                  <td>
                    <xsl:choose>
                      <xsl:when test="string(link) != ''"><a href="{link}"><xsl:value-of select="name"/></a></xsl:when>
                      <xsl:otherwise><xsl:value-of select="name"/></xsl:otherwise>
                    </xsl:choose>
                    <xsl:if test="string(nameExtended) != ''"> (<xsl:value-of select="nameExtended"/>)</xsl:if>
                    <xsl:for-each select="kitItems/kitItem"><div class="kitItem"><xsl:value-of select="name"/>: <xsl:value-of select="optionName"/></div></xsl:for-each>
                  </td>
                  <td><xsl:value-of select="sku"/></td>
                  <td><xsl:value-of select="quantity"/></td>
                  <td><xsl:value-of select="earlyPrice"/></td>
                  <td><xsl:value-of select="extendedPrice"/></td>
                </tr>
              </xsl:for-each>
            </tbody>
          </table>
          <xsl:if test="//couponItem">
            <ul class="JallavikCartCoupons">
              <xsl:for-each select="//couponItem"><li><xsl:value-of select="couponCode"/>: -<xsl:value-of select="discountAmount"/></li></xsl:for-each>
            </ul>
          </xsl:if>
          <p class="JallavikCartSubtotal">Subtotal: <xsl:value-of select="$cart/subTotal"/></p>
        </xsl:otherwise>
      </xsl:choose>
      <p class="JallavikCartLinks">
        <xsl:if test="string(//shoppingUrl) != ''"><a href="{//shoppingUrl}">Continue shopping</a><xsl:text> </xsl:text></xsl:if>
        <xsl:if test="string(//checkoutUrl) != '' and $cart//cartItem"><a href="{//checkoutUrl}">Checkout</a></xsl:if>
      </p>
    </div>
  </xsl:template>
</xsl:stylesheet>
