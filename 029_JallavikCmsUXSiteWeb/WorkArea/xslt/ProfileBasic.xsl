<?xml version="1.0" encoding="utf-8"?>
<!-- UserProfile control: a member's avatar, names, e-mail address (when shown), profile attributes and personal tags. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="no" omit-xml-declaration="yes"/>
  <xsl:template match="/root">
    <xsl:for-each select="user">
      <div class="JallavikProfile" id="profile_{id}">
        <xsl:if test="avatar != ''">
          <img class="avatar" alt="{displayname}" src="{avatar}" width="{/root/avatarwidth}" height="{/root/avatarheight}"/>
        </xsl:if>
        <h3 class="displayName"><xsl:value-of select="displayname"/></h3>
        <p class="name"><xsl:value-of select="firstname"/><xsl:text> </xsl:text><xsl:value-of select="lastname"/></p>
        <xsl:if test="/root/enableEmailDisplay = 'true' and emailAddress != ''">
          <p class="email"><a href="mailto:{emailAddress}"><xsl:value-of select="emailAddress"/></a></p>
        </xsl:if>
        <xsl:if test="attributes/attribute">
          <dl class="attributes">
            <xsl:for-each select="attributes/attribute">
              <dt><xsl:value-of select="name"/></dt><dd><xsl:value-of select="value"/></dd>
            </xsl:for-each>
          </dl>
        </xsl:if>
        <xsl:if test="personaltags/personaltag">
          <ul class="personalTags">
            <xsl:for-each select="personaltags/personaltag">
              <li><a href="{tagTemplate}"><xsl:value-of select="tag"/></a></li>
            </xsl:for-each>
          </ul>
        </xsl:if>
      </div>
    </xsl:for-each>
  </xsl:template>
</xsl:stylesheet>
