<?xml version="1.0" encoding="UTF-8"?>
<!-- MODS to MARC21 XML: title to 245 $a, personal name to 100 $a, place, publisher and date issued
     to 260 $a $b $c, topics to 650 $a, ISBN identifiers to 020 $a. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:mods="http://www.loc.gov/mods/v3" xmlns="http://www.loc.gov/MARC21/slim" exclude-result-prefixes="mods">
  <xsl:output method="xml" indent="yes" omit-xml-declaration="yes"/>
  <xsl:template match="/">
    <collection>
      <xsl:for-each select="//mods:mods">
        <record>
          <leader>00000nam a2200000 a 4500</leader>
          <xsl:for-each select="mods:identifier[@type='isbn']"><datafield tag="020" ind1=" " ind2=" "><subfield code="a"><xsl:value-of select="."/></subfield></datafield></xsl:for-each>
          <xsl:for-each select="mods:name[1]"><datafield tag="100" ind1="1" ind2=" "><subfield code="a"><xsl:value-of select="mods:namePart"/></subfield></datafield></xsl:for-each>
          <xsl:for-each select="mods:titleInfo[1]"><datafield tag="245" ind1="0" ind2="0"><subfield code="a"><xsl:value-of select="mods:title"/></subfield></datafield></xsl:for-each>
          <xsl:for-each select="mods:originInfo[1]">
            <datafield tag="260" ind1=" " ind2=" ">
              <subfield code="a"><xsl:value-of select="mods:place/mods:placeTerm"/></subfield>
              <subfield code="b"><xsl:value-of select="mods:publisher"/></subfield>
              <subfield code="c"><xsl:value-of select="mods:dateIssued"/></subfield>
            </datafield>
          </xsl:for-each>
          <xsl:for-each select="mods:subject/mods:topic"><datafield tag="650" ind1=" " ind2="4"><subfield code="a"><xsl:value-of select="."/></subfield></datafield></xsl:for-each>
        </record>
      </xsl:for-each>
    </collection>
  </xsl:template>
</xsl:stylesheet>
