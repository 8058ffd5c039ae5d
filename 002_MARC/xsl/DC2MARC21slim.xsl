<?xml version="1.0" encoding="UTF-8"?>
<!-- Dublin Core (OAI, SRW or RDF form) to MARC21 XML: each element holding dc: elements becomes a
     record; title to 245 $a, creator to 100 $a, publisher and date to 260 $b $c, subject to
     650 $a, identifier to 020 $a. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:dc="http://purl.org/dc/elements/1.1/" xmlns="http://www.loc.gov/MARC21/slim" exclude-result-prefixes="dc">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes"/>
  <xsl:template match="/">
    <collection>
      <xsl:for-each select="//*[dc:*]">
        <record>
          <leader>00000nam a2200000 a 4500</leader>
          <xsl:for-each select="dc:identifier"><datafield tag="020" ind1=" " ind2=" "><subfield code="a"><xsl:value-of select="."/></subfield></datafield></xsl:for-each>
          <xsl:for-each select="dc:creator[1]"><datafield tag="100" ind1="1" ind2=" "><subfield code="a"><xsl:value-of select="."/></subfield></datafield></xsl:for-each>
          <xsl:for-each select="dc:title[1]"><datafield tag="245" ind1="0" ind2="0"><subfield code="a"><xsl:value-of select="."/></subfield></datafield></xsl:for-each>
          <xsl:if test="dc:publisher or dc:date">
            <datafield tag="260" ind1=" " ind2=" ">
              <xsl:for-each select="dc:publisher[1]"><subfield code="b"><xsl:value-of select="."/></subfield></xsl:for-each>
              <xsl:for-each select="dc:date[1]"><subfield code="c"><xsl:value-of select="."/></subfield></xsl:for-each>
            </datafield>
          </xsl:if>
          <xsl:for-each select="dc:subject"><datafield tag="650" ind1=" " ind2="4"><subfield code="a"><xsl:value-of select="."/></subfield></datafield></xsl:for-each>
        </record>
      </xsl:for-each>
    </collection>
  </xsl:template>
</xsl:stylesheet>
