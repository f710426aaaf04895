<?xml version="1.0" encoding="utf-8"?>
<!--
  The record forms of TabbedForm.aspx. The input is a form layout (UTF-16 XML kept in the database):
    <Layout Code=".."><Page Number="1" Caption=".."><Control Tag="<field tag>" Width=".." .../>...</Page></Layout>
  and the parameter xmlinput names the record XML that PMXML.GetXMLEx wrote (xml/<session>.xml):
    <Record D_ID R_ID ...><Field Tag Prompt Type ReadOnly [AddressProc] [Database DatabaseDescription]>
      <Value/> | <Value1/><Value2/> | <Code Value Description On/>...</Field></Record>
  A record without R_ID is a search form: an input per field, which the host page's RetrieveSearchData()
  (scripts/FacialRecognition.js) packs into its txttempXMLData. A record with R_ID is shown read only.
  Each layout page is a tab in field order; fields of the record the layout does not place follow them.
  A related database (RelationalList) is a link that posts the host page's RelationalClick; a field with
  an address function has a Map link that posts the host page's AddressClick.
  UniversalTabLayoutFull/1080/1024/900.xsl import this file and set FormClass.
-->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="no"/>

  <xsl:param name="xmlinput"/>
  <xsl:variable name="FormClass" select="'tabbedForm'"/>
  <xsl:variable name="Record" select="document($xmlinput)/Record"/>
  <xsl:variable name="Search" select="string($Record/@R_ID) = ''"/>
  <xsl:variable name="Placed" select="//Control/@Tag"/>

  <xsl:template match="/">
    <html>
      <head>
        <link rel="stylesheet" type="text/css" href="styles/FacialRecognition.css"/>
        <script type="text/javascript" src="scripts/FacialRecognition.js"></script>
      </head>
      <body class="tabbedFormBody">
        <div id="tabbedForm" class="{$FormClass}" data-d_id="{$Record/@D_ID}" data-r_id="{$Record/@R_ID}">
          <xsl:attribute name="data-mode">
            <xsl:choose>
              <xsl:when test="$Search">search</xsl:when>
              <xsl:otherwise>display</xsl:otherwise>
            </xsl:choose>
          </xsl:attribute>
          <xsl:for-each select="//Page">
            <div class="tfPage">
              <div class="tfTab"><xsl:value-of select="@Caption"/></div>
              <table class="tfTable">
                <xsl:for-each select="Control">
                  <xsl:variable name="Tag" select="string(@Tag)"/>
                  <xsl:apply-templates select="$Record/Field[@Tag = $Tag]">
                    <xsl:with-param name="Width" select="@Width"/>
                  </xsl:apply-templates>
                </xsl:for-each>
              </table>
            </div>
          </xsl:for-each>
          <xsl:if test="$Record/Field[not(@Tag = $Placed)]">
            <div class="tfPage">
              <table class="tfTable">
                <xsl:apply-templates select="$Record/Field[not(@Tag = $Placed)]"/>
              </table>
            </div>
          </xsl:if>
        </div>
      </body>
    </html>
  </xsl:template>

  <!-- one field: its prompt and its input (search) or value (display); a search leaves out the fields it
       gave no value to fill (those it does not search on) -->
  <xsl:template match="Field">
    <xsl:param name="Width" select="''"/>
    <xsl:if test="not($Search) or * or @Database or @Type = 'SingleSelectList' or @Type = 'MultiSelectList'">
    <tr class="tfRow">
      <td class="tfPrompt"><label for="tf_{@Tag}"><xsl:value-of select="@Prompt"/></label></td>
      <td class="tfInput">
        <xsl:choose>
          <xsl:when test="@Database">
            <a href="#" id="tf_{@Tag}" class="tfRelational" data-database="{@Database}" onclick="return tfRelational(this);">
              <xsl:attribute name="data-key">
                <xsl:choose>
                  <xsl:when test="$Search"><xsl:value-of select="@Tag"/></xsl:when>
                  <xsl:otherwise><xsl:value-of select="$Record/@R_ID"/></xsl:otherwise>
                </xsl:choose>
              </xsl:attribute>
              <xsl:choose>
                <xsl:when test="string(@DatabaseDescription) != ''"><xsl:value-of select="@DatabaseDescription"/></xsl:when>
                <xsl:otherwise><xsl:value-of select="@Prompt"/></xsl:otherwise>
              </xsl:choose>
            </a>
          </xsl:when>
          <xsl:when test="$Search">
            <xsl:call-template name="SearchInput">
              <xsl:with-param name="Width" select="$Width"/>
            </xsl:call-template>
          </xsl:when>
          <xsl:otherwise>
            <span id="tf_{@Tag}" class="tfValue">
              <xsl:choose>
                <xsl:when test="Code">
                  <xsl:for-each select="Code[@On = '1']">
                    <xsl:if test="position() &gt; 1">, </xsl:if>
                    <xsl:choose>
                      <xsl:when test="string(@Description) != ''"><xsl:value-of select="@Description"/></xsl:when>
                      <xsl:otherwise><xsl:value-of select="@Value"/></xsl:otherwise>
                    </xsl:choose>
                  </xsl:for-each>
                </xsl:when>
                <xsl:when test="Value1">
                  <xsl:value-of select="Value1"/>
                  <xsl:if test="string(Value2) != ''"> - <xsl:value-of select="Value2"/></xsl:if>
                </xsl:when>
                <xsl:otherwise><xsl:value-of select="Value"/></xsl:otherwise>
              </xsl:choose>
            </span>
            <xsl:if test="string(@AddressProc) != ''">
              <xsl:text> </xsl:text>
              <a href="#" class="tfAddress" data-proc="{@AddressProc}" onclick="return tfAddress(this);">Map</a>
            </xsl:if>
          </xsl:otherwise>
        </xsl:choose>
      </td>
    </tr>
    </xsl:if>
  </xsl:template>

  <xsl:template name="SearchInput">
    <xsl:param name="Width"/>
    <xsl:variable name="Style">
      <xsl:if test="string(number($Width)) != 'NaN'">width:<xsl:value-of select="$Width"/>px</xsl:if>
    </xsl:variable>
    <xsl:choose>
      <xsl:when test="Code or @Type = 'SingleSelectList' or @Type = 'MultiSelectList'">
        <select id="tf_{@Tag}" name="tf_{@Tag}" class="tfField" data-tag="{@Tag}" data-part="Code" multiple="multiple" size="{count(Code) + 1}" style="{$Style}">
          <xsl:for-each select="Code">
            <option value="{@Value}">
              <xsl:if test="@On = '1'"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if>
              <xsl:choose>
                <xsl:when test="string(@Description) != ''"><xsl:value-of select="@Description"/></xsl:when>
                <xsl:otherwise><xsl:value-of select="@Value"/></xsl:otherwise>
              </xsl:choose>
            </option>
          </xsl:for-each>
        </select>
      </xsl:when>
      <xsl:when test="Value1 or Value2">
        <input type="text" id="tf_{@Tag}" name="tf_{@Tag}" class="tfField tfRange" data-tag="{@Tag}" data-part="Value1" value="{Value1}"/>
        <xsl:text> to </xsl:text>
        <input type="text" id="tf_{@Tag}_2" name="tf_{@Tag}_2" class="tfField tfRange" data-tag="{@Tag}" data-part="Value2" value="{Value2}"/>
      </xsl:when>
      <xsl:when test="@Type = 'YesNo'">
        <select id="tf_{@Tag}" name="tf_{@Tag}" class="tfField" data-tag="{@Tag}" data-part="Value">
          <option value=""></option>
          <option value="1"><xsl:if test="Value = '1'"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if>Yes</option>
          <option value="0"><xsl:if test="Value = '0'"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if>No</option>
        </select>
      </xsl:when>
      <xsl:otherwise>
        <input type="text" id="tf_{@Tag}" name="tf_{@Tag}" class="tfField" data-tag="{@Tag}" data-part="Value" value="{Value}" style="{$Style}"/>
      </xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
