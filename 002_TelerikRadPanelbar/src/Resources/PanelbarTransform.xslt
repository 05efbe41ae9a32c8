<?xml version="1.0" encoding="utf-8"?>
<!-- Turns the content file into the bar: each Header a clickable row, its Items a block of links
     below it that starts with InitialDisplay. Every class, id and script argument ends in
     PanelbarID, so two bars on one page stay apart. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" />
  <xsl:param name="InitialDisplay" />
  <xsl:param name="PanelbarWidth" />
  <xsl:param name="ItemBackGroundColor" />
  <xsl:param name="PanelbarID" />
  <xsl:param name="PanelbarStyle" />
  <xsl:param name="HeaderBackground" />

  <xsl:template match="/Panelbar">
    <div id="RadPanelbar{$PanelbarID}" class="RadPanelbar{$PanelbarID}" style="width:{$PanelbarWidth};background-color:{$HeaderBackground};{$PanelbarStyle}">
      <xsl:apply-templates select="Header" />
    </div>
  </xsl:template>

  <xsl:template match="Header">
    <xsl:variable name="section" select="concat('RadPanelbarSection', position(), $PanelbarID)" />
    <div id="RadPanelbarHeader{position()}{$PanelbarID}" class="Header{$PanelbarID}"
         onclick="RadPanelbarToggle('{$section}')"
         onmouseover="RadPanelbarHeaderOver(this, '{$PanelbarID}')"
         onmouseout="RadPanelbarHeaderOut(this, '{$PanelbarID}')">
      <xsl:value-of select="@Text" />
    </div>
    <div id="{$section}" class="Section{$PanelbarID}" style="{$InitialDisplay};background-color:{$ItemBackGroundColor}">
      <xsl:for-each select="Item">
        <a class="Item{$PanelbarID}">
          <xsl:if test="@Href"><xsl:attribute name="href"><xsl:value-of select="@Href" /></xsl:attribute></xsl:if>
          <xsl:value-of select="@Text" />
        </a>
      </xsl:for-each>
    </div>
  </xsl:template>
</xsl:stylesheet>
