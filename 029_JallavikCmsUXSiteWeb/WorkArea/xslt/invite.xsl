<?xml version="1.0" encoding="utf-8"?>
<!-- Invite control: the invitation form (recipients' e-mail addresses, optional message), or the invitations just sent. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="no" omit-xml-declaration="yes"/>
  <xsl:variable name="uniqueId" select="/result/config/uniqueId"/>
  <xsl:template match="/result">
    <div class="JallavikInvite" id="{$uniqueId}_invite">
      <h3><xsl:value-of select="titlebar/itemText"/></h3>
      <xsl:if test="info/itemEnabled = 'true'"><p class="info"><xsl:value-of select="info/itemText"/></p></xsl:if>
      <xsl:choose>
        <xsl:when test="config/displayMode = 'baseUI'">
          <input type="hidden" name="{$uniqueId}_inviteHdn" value="1"/>
          <p><label><xsl:value-of select="emails/itemText"/><br/>
            <textarea name="{$uniqueId}_inviteEmailAddress" cols="{emails/columns}" rows="{emails/rows}"></textarea></label></p>
          <xsl:if test="message/itemEnabled = 'true'">
            <p><label><xsl:value-of select="message/itemText"/><br/>
              <textarea name="{$uniqueId}_inviteMessage" cols="{message/columns}" rows="{message/rows}"><xsl:value-of select="config/defaultOptionalMsg"/></textarea></label></p>
          </xsl:if>
          <input type="submit" value="{button/itemText}"/>
        </xsl:when>
        <xsl:when test="config/displayMode = 'responseUI'">
          <ul>
            <xsl:for-each select="items/item">
              <li>
                <xsl:choose>
                  <xsl:when test="errorMsg != ''"><span class="error"><xsl:value-of select="errorMsg"/></span></xsl:when>
                  <xsl:when test="isUser = 'true'"><xsl:value-of select="email"/><xsl:text> </xsl:text><xsl:value-of select="/result/config/alreadyUserMsg"/></xsl:when>
                  <xsl:otherwise><xsl:value-of select="email"/><xsl:text> </xsl:text><xsl:value-of select="/result/config/sentInvitationMsg"/></xsl:otherwise>
                </xsl:choose>
              </li>
            </xsl:for-each>
          </ul>
        </xsl:when>
      </xsl:choose>
    </div>
  </xsl:template>
</xsl:stylesheet>
