<?xml version="1.0" encoding="UTF-8"?>
<!-- MARC21 XML to MODS: title (245 $a), author (100 $a), place, publisher and date (260 $a $b $c),
     subjects (650 $a) and ISBN (020 $a). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:marc="http://www.loc.gov/MARC21/slim" xmlns="http://www.loc.gov/mods/v3" exclude-result-prefixes="marc">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes"/>
  <xsl:template match="/">
    <modsCollection>
      <xsl:for-each select="//marc:record">
        <mods version="3.5">
          <titleInfo><title><xsl:value-of select="marc:datafield[@tag='245']/marc:subfield[@code='a']"/></title></titleInfo>
          <xsl:for-each select="marc:datafield[@tag='100']">
            <name type="personal"><namePart><xsl:value-of select="marc:subfield[@code='a']"/></namePart></name>
          </xsl:for-each>
          <xsl:for-each select="marc:datafield[@tag='260']">
            <originInfo>
              <place><placeTerm type="text"><xsl:value-of select="marc:subfield[@code='a']"/></placeTerm></place>
              <publisher><xsl:value-of select="marc:subfield[@code='b']"/></publisher>
              <dateIssued><xsl:value-of select="marc:subfield[@code='c']"/></dateIssued>
            </originInfo>
          </xsl:for-each>
          <xsl:for-each select="marc:datafield[@tag='650']">
            <subject><topic><xsl:value-of select="marc:subfield[@code='a']"/></topic></subject>
          </xsl:for-each>
          <xsl:for-each select="marc:datafield[@tag='020']">
            <identifier type="isbn"><xsl:value-of select="marc:subfield[@code='a']"/></identifier>
          </xsl:for-each>
        </mods>
      </xsl:for-each>
    </modsCollection>
  </xsl:template>
</xsl:stylesheet>
