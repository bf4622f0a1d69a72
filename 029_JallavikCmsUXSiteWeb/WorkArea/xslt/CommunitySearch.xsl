<?xml version="1.0" encoding="utf-8"?>
<!-- Community search results (CommunitySearch control): one row a member or group, linked to its profile template. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" indent="no"/>
  <xsl:template match="/root">
    <xsl:choose>
      <xsl:when test="accessDenied = 'true'"><div class="CommunitySearch_AccessDenied"><xsl:value-of select="stringAccessDenied"/></div></xsl:when>
      <xsl:when test="not(items/item)"><div class="CommunitySearch_EmptyResult"><xsl:value-of select="stringEmptyResult"/></div></xsl:when>
      <xsl:otherwise>
        <table class="CommunitySearch_ResultTable"><tbody><xsl:apply-templates select="items/item"/></tbody></table>
      </xsl:otherwise>
    </xsl:choose>
  </xsl:template>
  <xsl:template match="item">
    <tr class="{concat('CommunitySearch_ResultTable', substring('Odd', 1, 3 * (oddrow = 'true')), substring('Even', 1, 4 * (oddrow != 'true')), 'Row')}">
      <td class="CommunitySearch_ResultTableDataAvatar"><img alt="{displayName}" src="{avatar}"/></td>
      <td class="CommunitySearch_ResultTableDataMember">
        <xsl:choose>
          <xsl:when test="string(templateProfile) != ''"><a href="{templateProfile}?{templateParameter}={userId}"><xsl:value-of select="displayName"/></a></xsl:when>
          <xsl:otherwise><xsl:value-of select="displayName"/></xsl:otherwise>
        </xsl:choose>
        <xsl:if test="fitsResultProfile = 'true' and /root/showNameEmail = 'true'"><xsl:text> </xsl:text><span class="CommunitySearch_Result_Email"><xsl:value-of select="email"/></span></xsl:if>
      </td>
      <td class="CommunitySearch_ResultTableDataStatus">
        <xsl:choose>
          <xsl:when test="isAFriend = 'true'"><xsl:value-of select="/root/stringIsAFriend"/></xsl:when>
          <xsl:when test="isAPendingFriend = 'true'"><xsl:value-of select="/root/stringPendingFriend"/></xsl:when>
          <xsl:when test="isARequestedFriend = 'true'"><xsl:value-of select="/root/stringSentFriendRequest"/></xsl:when>
        </xsl:choose>
      </td>
    </tr>
  </xsl:template>
</xsl:stylesheet>
