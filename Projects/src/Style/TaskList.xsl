<?xml version="1.0"?>
<!-- One table row per task of a FOR XML RAW result, in the tasks list's header's column order. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="html" />

	<xsl:template match="/">
		<xsl:for-each select="ROOT/row">
			<tr bgcolor="#ffffff">
				<td><a class="stdlink" href="EditTask.aspx?Row_ID={@Row_ID}"><xsl:value-of select="@Title" /></a></td>
				<td><xsl:value-of select="@EmailAlias" /></td>
				<td><xsl:value-of select="@StartDate" /></td>
				<td><xsl:value-of select="@DueDate" /></td>
				<td><xsl:value-of select="@StatusText" /></td>
				<td><xsl:value-of select="@Priority" /></td>
				<td><xsl:value-of select="@ProjTitle" /></td>
				<td><xsl:value-of select="@DeptName" /></td>
				<td><xsl:value-of select="@PercentComplete" /></td>
			</tr>
		</xsl:for-each>
	</xsl:template>
</xsl:stylesheet>
