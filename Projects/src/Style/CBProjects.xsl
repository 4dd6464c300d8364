<?xml version="1.0"?>
<!-- The options of a drop-down list, one per project, selected where its Row_ID is selIndex;
     titles longer than truncateLimit are cut to that many characters and "...". -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="html" />
	<xsl:param name="selIndex" />
	<xsl:param name="truncateLimit" />

	<xsl:template match="/">
		<xsl:for-each select="ROOT/tblProjects">
			<option value="{@Row_ID}"><xsl:if test="@Row_ID = $selIndex"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if>
				<xsl:choose>
					<xsl:when test="string-length(@Title) &gt; $truncateLimit"><xsl:value-of select="concat(substring(@Title, 1, $truncateLimit), '...')" /></xsl:when>
					<xsl:otherwise><xsl:value-of select="@Title" /></xsl:otherwise>
				</xsl:choose>
			</option>
		</xsl:for-each>
	</xsl:template>
</xsl:stylesheet>
