<?xml version="1.0" encoding="utf-8"?>
<!-- Messaging control, recipient search: the users found, each with a box to pick as a recipient. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="no" omit-xml-declaration="yes"/>
  <xsl:template match="/root">
    <div class="MsgUserSelect" id="{controlId}_userSelect">
      <ul>
        <xsl:for-each select="items/item[userId != '']">
          <li>
            <label>
              <input type="checkbox" class="MsgUserSelect_user" name="{/root/controlId}_recipient" value="{userId}"/>
              <xsl:if test="avatar != ''"><img class="avatar" alt="" src="{avatar}"/></xsl:if>
              <span class="displayName"><xsl:value-of select="displayName"/></span>
            </label>
          </li>
        </xsl:for-each>
      </ul>
    </div>
  </xsl:template>
</xsl:stylesheet>
