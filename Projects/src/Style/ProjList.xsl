<?xml version="1.0"?>
<!-- One table row per project of the projects list's FOR XML RAW result, in its header's column order. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="html" />

	<xsl:template match="/">
		<xsl:for-each select="ROOT/row">
			<tr bgcolor="#ffffff">
				<td><a class="stdlink" href="EditProject.aspx?Row_ID={@Row_ID}"><xsl:value-of select="@Title" /></a> (<a class="stdlink" href="taskslist.aspx?ProjectID={@Row_ID}">tasks</a>)</td>
				<td><xsl:value-of select="@EmailAlias" /></td>
				<td><xsl:value-of select="@StartDate" /></td>
				<td><xsl:value-of select="@DueDate" /></td>
				<td><xsl:value-of select="@StatusText" /></td>
				<td><xsl:value-of select="@Priority" /></td>
				<td><xsl:value-of select="@DeptName" /></td>
				<td><xsl:value-of select="@PercentComplete" /></td>
			</tr>
		</xsl:for-each>
	</xsl:template>
</xsl:stylesheet>
