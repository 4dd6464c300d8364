<?xml version="1.0"?>
<!-- The options form, filled from the employee's tblEmpPreferences row (defaults when there is none). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
	<xsl:output method="html" />

	<xsl:template match="/">
		<xsl:variable name="prefs" select="ROOT/tblEmpPreferences" />
		<table>
			<tr><td>Initial view</td><td><select name="InitialView">
				<option value="0">Projects list</option>
				<option value="1"><xsl:if test="$prefs/@InitialView = 1"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if>Tasks list</option>
			</select></td></tr>
			<xsl:call-template name="checkbox"><xsl:with-param name="name">ShowArchievedProjs</xsl:with-param><xsl:with-param name="value" select="$prefs/@ShowArchievedProjs" /><xsl:with-param name="text">Show archived projects</xsl:with-param></xsl:call-template>
			<xsl:call-template name="checkbox"><xsl:with-param name="name">ShowCancelledProjs</xsl:with-param><xsl:with-param name="value" select="$prefs/@ShowCancelledProjs" /><xsl:with-param name="text">Show cancelled projects</xsl:with-param></xsl:call-template>
			<xsl:call-template name="checkbox"><xsl:with-param name="name">ShowArchievedTasks</xsl:with-param><xsl:with-param name="value" select="$prefs/@ShowArchievedTasks" /><xsl:with-param name="text">Show archived tasks</xsl:with-param></xsl:call-template>
			<xsl:call-template name="checkbox"><xsl:with-param name="name">ShowCancelledTasks</xsl:with-param><xsl:with-param name="value" select="$prefs/@ShowCancelledTasks" /><xsl:with-param name="text">Show cancelled tasks</xsl:with-param></xsl:call-template>
			<xsl:call-template name="sort"><xsl:with-param name="name">ProjectsSortOn</xsl:with-param><xsl:with-param name="table">tblProjects</xsl:with-param><xsl:with-param name="value" select="$prefs/@ProjectsSortOn" /><xsl:with-param name="text">Sort projects on</xsl:with-param></xsl:call-template>
			<xsl:call-template name="sort"><xsl:with-param name="name">TasksSortOn</xsl:with-param><xsl:with-param name="table">tblTasks</xsl:with-param><xsl:with-param name="value" select="$prefs/@TasksSortOn" /><xsl:with-param name="text">Sort tasks on</xsl:with-param></xsl:call-template>
		</table>
		<input type="submit" value=" Save " />
	</xsl:template>

	<xsl:template name="checkbox">
		<xsl:param name="name" /><xsl:param name="value" /><xsl:param name="text" />
		<tr><td><xsl:value-of select="$text" /></td><td><input type="checkbox" name="{$name}">
			<xsl:if test="$value = 1"><xsl:attribute name="checked">checked</xsl:attribute></xsl:if>
		</input></td></tr>
	</xsl:template>

	<!-- A sort setting is stored as "column ASC" or "column DESC". -->
	<xsl:template name="sort">
		<xsl:param name="name" /><xsl:param name="table" /><xsl:param name="value" /><xsl:param name="text" />
		<xsl:variable name="column" select="substring-before($value, ' ')" />
		<tr><td><xsl:value-of select="$text" /></td><td><select name="{$name}">
			<xsl:call-template name="option"><xsl:with-param name="value" select="concat($table, '.Title')" /><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Title</xsl:with-param></xsl:call-template>
			<xsl:call-template name="option"><xsl:with-param name="value">tblEmployees.EmailAlias</xsl:with-param><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Owner</xsl:with-param></xsl:call-template>
			<xsl:call-template name="option"><xsl:with-param name="value" select="concat($table, '.StartDate')" /><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Start</xsl:with-param></xsl:call-template>
			<xsl:call-template name="option"><xsl:with-param name="value" select="concat($table, '.DueDate')" /><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Due</xsl:with-param></xsl:call-template>
			<xsl:call-template name="option"><xsl:with-param name="value">tblStatusCodes.StatusText</xsl:with-param><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Status</xsl:with-param></xsl:call-template>
			<xsl:call-template name="option"><xsl:with-param name="value" select="concat($table, '.PriorityCode')" /><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Priority</xsl:with-param></xsl:call-template>
			<xsl:call-template name="option"><xsl:with-param name="value">tblDepartments.DeptName</xsl:with-param><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Department</xsl:with-param></xsl:call-template>
			<xsl:call-template name="option"><xsl:with-param name="value" select="concat($table, '.PercentComplete')" /><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">% Complete</xsl:with-param></xsl:call-template>
			<xsl:if test="$table = 'tblTasks'">
				<xsl:call-template name="option"><xsl:with-param name="value">tblProjects.Title</xsl:with-param><xsl:with-param name="current" select="$column" /><xsl:with-param name="text">Project</xsl:with-param></xsl:call-template>
			</xsl:if>
		</select>
		<select name="{$name}Order">
			<option value="ASC">Ascending</option>
			<option value="DESC"><xsl:if test="substring-after($value, ' ') = 'DESC'"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if>Descending</option>
		</select></td></tr>
	</xsl:template>

	<xsl:template name="option">
		<xsl:param name="value" /><xsl:param name="current" /><xsl:param name="text" />
		<option value="{$value}"><xsl:if test="$value = $current"><xsl:attribute name="selected">selected</xsl:attribute></xsl:if><xsl:value-of select="$text" /></option>
	</xsl:template>
</xsl:stylesheet>
