<?xml version="1.0" encoding="utf-8"?>
<!-- The document menu's markup (DmsMenu.GetDmsMenu): one list item a menu entry, in the menu's order; the
     first entry of each group is marked so that the groups can be set apart. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:tellara="http://www.vendor.example/cms/workarea/dms/dmsmenu" exclude-result-prefixes="tellara">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no" />

  <xsl:template match="/tellara:jallavik">
    <xsl:apply-templates select="tellara:dmsMenu" />
  </xsl:template>

  <xsl:template match="tellara:dmsMenu">
    <xsl:variable name="item" select="tellara:dmsContentItem" />
    <ul class="dmsMenu dmsMenu{@menuType}" id="dmsMenu{$item/@id}_{$item/@languageId}" title="{$item/@title}">
      <xsl:apply-templates select="$item/tellara:dmsMenuItem" />
    </ul>
  </xsl:template>

  <xsl:template match="tellara:dmsMenuItem">
    <li class="{@menuItemType}">
      <xsl:if test="position() &gt; 1 and preceding-sibling::tellara:dmsMenuItem[1]/@group != @group">
        <xsl:attribute name="class"><xsl:value-of select="concat(@menuItemType, ' dmsMenuGroupStart')" /></xsl:attribute>
      </xsl:if>
      <a href="{tellara:href}">
        <xsl:if test="string(tellara:onclick)">
          <xsl:attribute name="onclick"><xsl:value-of select="tellara:onclick" /></xsl:attribute>
        </xsl:if>
        <xsl:if test="string(tellara:toolTip)">
          <xsl:attribute name="title"><xsl:value-of select="tellara:toolTip" /></xsl:attribute>
        </xsl:if>
        <xsl:value-of select="tellara:label" />
      </a>
    </li>
  </xsl:template>
</xsl:stylesheet>
