<?xml version="1.0" encoding="utf-8"?>
<!-- Messaging control: a private message to write (to, subject, text), or the notice of the last action. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="no" omit-xml-declaration="yes"/>
  <xsl:template match="/result">
    <div class="JallavikMessaging" id="{controlid}_messaging">
      <xsl:choose>
        <xsl:when test="displaymode = 'write'">
          <xsl:for-each select="items/item">
            <input type="hidden" name="{/result/controlid}_privatemessageid" value="{privatemessageid}"/>
            <input type="hidden" name="ektouserid{/result/controlid}" value="{touserid}"/>
            <p class="to"><xsl:value-of select="to"/></p>
            <p><input type="text" class="subject" name="ekpmsgsubject{/result/controlid}" value="{subject}"/></p>
            <p><textarea class="message" name="{/result/controlid}_message" rows="8" cols="50"><xsl:value-of select="message"/></textarea></p>
          </xsl:for-each>
        </xsl:when>
        <xsl:otherwise>
          <p class="{displaymode}"><xsl:value-of select="message"/></p>
        </xsl:otherwise>
      </xsl:choose>
    </div>
  </xsl:template>
</xsl:stylesheet>
