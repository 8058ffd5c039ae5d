<?xml version="1.0" encoding="UTF-8"?>
<!-- MARC21 XML to OAI Dublin Core, one record element per MARC record: title (245 $a), creator (100 $a),
     publisher and date (260 $b $c; Dublin Core has no place), subjects (650 $a), ISBN (020 $a). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:marc="http://www.loc.gov/MARC21/slim" xmlns:dc="http://purl.org/dc/elements/1.1/"
    xmlns:oai_dc="http://www.openarchives.org/OAI/2.0/oai_dc/" exclude-result-prefixes="marc">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes"/>
  <xsl:template match="/">
    <collection>
      <xsl:for-each select="//marc:record">
        <oai_dc:dc>
          <dc:title><xsl:value-of select="marc:datafield[@tag='245']/marc:subfield[@code='a']"/></dc:title>
          <xsl:for-each select="marc:datafield[@tag='100']"><dc:creator><xsl:value-of select="marc:subfield[@code='a']"/></dc:creator></xsl:for-each>
          <xsl:for-each select="marc:datafield[@tag='260']">
            <dc:publisher><xsl:value-of select="marc:subfield[@code='b']"/></dc:publisher>
            <dc:date><xsl:value-of select="marc:subfield[@code='c']"/></dc:date>
          </xsl:for-each>
          <xsl:for-each select="marc:datafield[@tag='650']"><dc:subject><xsl:value-of select="marc:subfield[@code='a']"/></dc:subject></xsl:for-each>
          <xsl:for-each select="marc:datafield[@tag='020']"><dc:identifier><xsl:value-of select="marc:subfield[@code='a']"/></dc:identifier></xsl:for-each>
        </oai_dc:dc>
      </xsl:for-each>
    </collection>
  </xsl:template>
</xsl:stylesheet>
