<?xml version="1.0" encoding="utf-8"?>
<!-- MyAccount control: the signed-in customer's personal information, billing and shipping addresses. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="no" omit-xml-declaration="yes"/>
  <xsl:variable name="strings" select="/root/resourceStrings"/>

  <xsl:template match="/root">
    <div class="JallavikMyAccount" id="{controlId}_myAccount">
      <xsl:choose>
        <xsl:when test="error = 'true'">
          <p class="error"><xsl:value-of select="errorMessage"/></p>
        </xsl:when>
        <xsl:when test="isLoggedIn != 'true'">
          <p class="notLoggedIn"><xsl:value-of select="$strings/youAreNotLoggedIn"/></p>
        </xsl:when>
        <xsl:otherwise>
          <xsl:apply-templates select="userInfo"/>
          <xsl:apply-templates select="billingInfo"/>
          <xsl:apply-templates select="shippingInfo"/>
        </xsl:otherwise>
      </xsl:choose>
    </div>
  </xsl:template>

  <xsl:template match="userInfo">
    <div class="personalInformation">
      <h3><xsl:value-of select="$strings/personalInformation"/></h3>
      <dl>
        <dt><xsl:value-of select="$strings/firstName"/></dt><dd class="firstName"><xsl:value-of select="firstName"/></dd>
        <dt><xsl:value-of select="$strings/lastName"/></dt><dd class="lastName"><xsl:value-of select="lastName"/></dd>
        <dt><xsl:value-of select="$strings/emailAddress"/></dt><dd class="emailAddress"><xsl:value-of select="emailAddress"/></dd>
      </dl>
      <xsl:if test="customProperties/property">
        <dl class="customProperties">
          <xsl:for-each select="customProperties/property">
            <dt><xsl:value-of select="name"/></dt><dd><xsl:value-of select="value"/></dd>
          </xsl:for-each>
        </dl>
      </xsl:if>
    </div>
  </xsl:template>

  <xsl:template match="billingInfo | shippingInfo">
    <div class="{local-name()}">
      <h3>
        <xsl:choose>
          <xsl:when test="local-name() = 'billingInfo'"><xsl:value-of select="$strings/billingAddress"/></xsl:when>
          <xsl:otherwise><xsl:value-of select="$strings/shippingAddress"/></xsl:otherwise>
        </xsl:choose>
      </h3>
      <address>
        <xsl:value-of select="name"/><br/>
        <xsl:if test="company != ''"><xsl:value-of select="company"/><br/></xsl:if>
        <xsl:value-of select="address1"/><br/>
        <xsl:if test="address2 != ''"><xsl:value-of select="address2"/><br/></xsl:if>
        <xsl:value-of select="city"/><xsl:text> </xsl:text><xsl:value-of select="postalCode"/><br/>
        <xsl:value-of select="phone1"/>
      </address>
    </div>
  </xsl:template>
</xsl:stylesheet>
