' Holds the string constants for SQLite cache file names and for building SQL text: file
' extensions, query punctuation, and table and column names grouped by table, with each table's
' columns sharing a prefix. It also has one helper that turns any text into a quoted SQL string
' literal. Nothing here keeps state.
Imports System.Data.SQLite
Imports System.Reflection

Module sqlNames

#Region "File Extensions"

  ' Information Cache File Extensions

  Friend Const T_ACacheFileExtension As String = ".cache.sql"
  ''' <summary>
  ''' Both extensions end in ".sql" and differ only by the leading "cache" or "jcache" part.
  ''' </summary>
  Friend Const T_JCacheFileExtension As String = ".jcache.sql"

#End Region

#Region "SQL Names"

  ' Common Query Constants

  Friend Const Q_CommentOpen As String = "/* "
  ''' <summary>
  ''' The open and close markers carry padding spaces, so text placed between them stays apart from
  ''' the delimiters.
  ''' </summary>
  Friend Const Q_CommentClose As String = " */"
  Friend Const Q_OrderBy As String = "ORDER BY"
  Friend Const Q_OpenBracket As String = "("
  Friend Const Q_CloseBracket As String = ")"
  Friend Const C_sql_Separator As Char = ","c
  ''' <summary>
  ''' Both order suffixes begin with a space, so they can go straight after a column name, as
  ''' "vco_pk" &amp; T_sql_Descending gives "vco_pk desc".
  ''' </summary>
  Friend Const T_sql_Ascending As String = " asc"
  Friend Const T_sql_Descending As String = " desc"
  Friend Const Q_QueryEnd As String = ";"
  Friend Const Q_Pipe As String = "|"
  Friend Const Q_All As String = "*"
  ''' <summary>
  ''' Opening and closing quotes are the same single quote, which is the SQL string delimiter.
  ''' </summary>
  Friend Const Q_QuoteOpen As String = "'"
  Friend Const Q_QuoteClose As String = "'"

  ' View, Table, Catalog, and Column Names

  Friend Const Q_view1 As String = "v1"
  Friend Const Q_view2 As String = "v2"
  Friend Const Q_tbl_temp1 As String = "tbl_temp1"

#Region "Vcalendar vCalendar Items"

  ' Vcalendar vCalendar Items

  Friend Const Q_tbl_vco As String = "vco"
  ''' <summary>
  ''' Each vco column name starts with this prefix, for example "vco_pk" and "vco_guid".
  ''' </summary>
  Friend Const Q_vco_ColPrefix As String = "vco_"
  Friend Const Q_vco_PK As String = "vco_pk"
  Friend Const Q_vco_Guid As String = "vco_guid"
  Friend Const Q_vco_Type As String = "vco_type"
  Friend Const Q_vco_ReadOnly As String = "vco_readonly"
  Friend Const Q_vco_Project As String = "vco_project"
  Friend Const Q_vco_Subproject As String = "vco_subproject"
  Friend Const Q_vco_Summary As String = "vco_summary"
  Friend Const Q_vco_Description As String = "vco_description"
  Friend Const Q_vco_XDescription As String = "vco_xdescription"
  Friend Const Q_vco_Percent As String = "vco_percent"
  Friend Const Q_vco_Priority As String = "vco_priority"
  ''' <summary>
  ''' Priority, start, end and committed each have a plain column and a matching "_raw" column.
  ''' </summary>
  Friend Const Q_vco_PriorityRaw As String = "vco_priority_raw"
  Friend Const Q_vco_DTStart As String = "vco_dtstart"
  Friend Const Q_vco_DTStartRaw As String = "vco_dtstart_raw"
  Friend Const Q_vco_DTEnd As String = "vco_dtend"
  Friend Const Q_vco_DTEndRaw As String = "vco_dtend_raw"
  Friend Const Q_vco_RTPeriod As String = "vco_rt_period"
  Friend Const Q_vco_RTInterval As String = "vco_rt_interval"
  Friend Const Q_vco_Committed As String = "vco_committed"
  Friend Const Q_vco_CommittedRaw As String = "vco_committed_raw"
  Friend Const Q_vco_Deadline As String = "vco_deadline"
  Friend Const Q_vco_NextAction As String = "vco_nextaction"

#End Region

#Region "Source Document and Source Document Links"

  ' Source Document and Source Document Links

  Friend Const Q_tbl_sd As String = "sd"
  Friend Const Q_sd_ColPrefix As String = "sd_"
  Friend Const Q_sd_ID As String = "sd_id"
  Friend Const Q_sd_FileName As String = "sd_name"
  Friend Const Q_sd_FilePath As String = "sd_path"
  Friend Const Q_sd_DocType As String = "sd_type"
  Friend Const Q_tbl_sdl As String = "sdl"
  Friend Const Q_sdl_ColPrefix As String = "sdl_"
  Friend Const Q_sdl_Url As String = "sdl_url"

#End Region

#Region "Assets"

  ' Assets 
  ' Definitions for all assets

  Friend Const Q_tbl_Asset As String = "ast"
  Friend Const Q_ast_ColPrefix As String = "ast_"
  Friend Const Q_ast_ID As String = "ast_id"
  Friend Const Q_ast_ID_Match As String = "ast_idm"
  Friend Const Q_ast_Type As String = "ast_type"
  Friend Const Q_ast_Inheritable As String = "ast_inherit"
  Friend Const Q_ast_Format As String = "ast_format"
  Friend Const Q_ast_Group As String = "ast_group"
  Friend Const Q_ast_Name As String = "ast_name"
  Friend Const Q_ast_Value As String = "ast_value"
  Friend Const Q_tbl_vco_ast As String = "vcoast"
  ''' <summary>
  ''' These two names follow the vcoast table name but use the "ast_" prefix.
  ''' </summary>
  Friend Const Q_ast_Role As String = "ast_role"
  Friend Const Q_ast_Raw As String = "ast_raw"

#End Region

#Region "Dataset"

  ' DataSet

  Friend Const Q_tbl_DSet As String = "dset"

#End Region


#End Region

  ''' <summary>
  ''' For the text a'b, a line feed, then c, the result is 'a''b'||char(10)||'c'. A Nothing value
  ''' fails at the first Replace.
  ''' </summary>
  Friend Function f_SQLWrapText(ByVal s_Value As String) As String
    ' Quotes a text value as an SQL literal, keeping line breaks
    s_Value = s_Value.Replace("'", "''")
    ' Quotes are doubled before this step, so the quotes it inserts stay single. CRLF is replaced
    ' before lone CR and LF, so the pair becomes one char(13,10) call instead of two.
    s_Value = s_Value.Replace(vbCrLf, "'||char(13,10)||'")
    s_Value = s_Value.Replace(vbCr, "'||char(13)||'")
    s_Value = s_Value.Replace(vbLf, "'||char(10)||'")
    Return "'" & s_Value & "'"
  End Function

End Module
