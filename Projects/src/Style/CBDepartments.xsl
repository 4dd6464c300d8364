<?xml version="1.0"?>
<!-- The options of a drop-down list, one per tblDepartments row; the row whose Row_ID is selIndex is selected. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="html" />
	<xsl:param name="selIndex" />

	<xsl:template match="/">
		<xsl:for-each select="ROOT/tblDepartments">
			<option value="{@Row_ID}"><xsl:if test="@Row_ID = $selIndex"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if><xsl:value-of select="@DeptName" /></option>
		</xsl:for-each>
	</xsl:template>
</xsl:stylesheet>
