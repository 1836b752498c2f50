' Holds the add-in's user options in memory, loads them once from the option store when
' constructed, and writes each back only when its value really changes. The same instance owns the
' licence object and a host options pane backed by a frmOptions form, both created lazily and
' released together by Destroy. The host pane drives a fixed cycle: InitializeData copies current
' values into the form, ValidateData checks for changes, and Submit pushes the form's values back
' through the property setters. It also works out vendor help and update links, and writes an HTML
' table of settings for diagnostics.
Imports MMNet = Mindjet.MindManager.Interop

Friend Class clsOptions

#Region " Constants "
	
	Friend Const B_TraceEvents As Boolean = False			 		         '11.4 added.
	
	Friend Const B_XHTMLTopicNotes As Boolean = False			         '13.5.2 added.
	
	Private Const B_DefReadBeforeWrite As Boolean = False			      '12.1 changed to false.

	''' <summary>
	''' Passed to SetTrial together with the product number and warning period when the licence key
	''' is first set up.
	''' </summary>
	Private Const N_TrialPeriod As Integer = 28
	Private Const N_ExpiryWarningPeriod As Integer = 5
	Private Const N_OutboundProduct As Integer = 806
	''' <summary>
	''' Text template for the name of the marker value, built once by f_TelltaleValue with the
	''' product number as its first argument.
	''' </summary>
	Private Const T_TelltaleValue As String = "Compatibility.%1%"
	
	''' <summary>
	''' Each T_ constant below is the stored name of an option, and the matching B_Def or T_Def
	''' constant is the value used when nothing is stored and when the form is reset to defaults.
	''' </summary>
	Private Const T_ShowSplash As String = "ShowSplash"
	Private Const B_DefShowSplash As Boolean = True
	Friend Const B_ModalSplash As Boolean = True                      '10.2.0 changed to true.
	
	Private Const T_PrivateStartDates As String = "CustomStartDates"	
	Private Const B_DefPrivateStartDates As Boolean = False           '10.2.0 added.
	
	
	Private Const T_DateDisplayFormat As String = "DateDisplayFormat"
	Private Const T_DefDateDisplayFormat As String = "d"
	
	Private Const T_DateStorageFormat As String = "DateStorageFormat"
	Private Const T_DefDateStorageFormat As String = "s"


	Private Const T_FunnelTimelines As String = "FunnelTimelines"
	Private Const B_DefFunnelTimelines As Boolean = True

	Private Const T_InheritInTrees As String = "InheritInTrees"
	Private Const B_DefInheritInTrees As Boolean = True               '10.1.6 Changed to true.

	Private Const T_AutoDelegation As String = "AutoDelegation" 
	Private Const B_DefAutoDelegation As Boolean = True					'11.0 set to true.

	Private Const T_ScanJournals As String = "ScanJournals"
	Private Const B_DefScanJournals As Boolean = False

	Private Const T_RM2Compat As String = "RM2Compat"
	Private Const B_DefRM2Compat As Boolean = False					      '10.9.4 changed to false.

	Private Const T_UseCacheFiles As String = "UseCacheFiles"
	Private Const B_DefUseCacheFiles As Boolean = True         '10.1.7 added to control regeneration of globals and asset caches.
	''' <summary>
	''' No stored name goes with this default because RefreshCacheFiles is never read or written to
	''' the store; it starts False in every session.
	''' </summary>
	Private Const B_DefRefreshCacheFiles As Boolean = False
		
	Private Const T_PersistDatabaseFile As String = "PersistDatabaseFile"
	Private Const B_DefPersistDatabaseFile As Boolean = False

	Private Const T_AccumulateAssets As String = "AccumulateAssets"
	Private Const B_DefAccumulateAssets As Boolean = True

	Private Const T_DictionaryFolder As String = "DictionaryFolder"

	Private Const T_PUIBuild As String = "PUIBuild"

	Private Const T_CustomHelpFile As String = "CustomHelpFile"       '10.2.1 added to avoid hard-coding in subclients.
	Private Const T_CustomHelpURL As String = "CustomHelpURL"         '10.2.1 added. 
	Private Const T_CustomVendorHomeURL As String = "CustomVendorHomeURL"
	Private Const T_CustomVendorPurchaseURL As String = "CustomVendorPurchaseURL"
	
	'10.3.1 removed section on splash screens.

#End Region '  Constants

#Region " Fields "

	''' <summary>
	''' Never assigned in this class, so it stays empty and HasTellTale's getter re-reads the stored
	''' marker on every access.
	''' </summary>
	Private s__TellTaleKey As String = ""
	Private b__HasTelltale As Boolean = False

	Private b__ShowSplash As Boolean = B_DefShowSplash                '11.1 always use default value.
	Private b__ForceSplash As Boolean = False                         '11.2 overrides show splash for beta.

  Private b__PrivateStartDates As Boolean = B_DefPrivateStartDates

	Private s__DateDisplayFormat As String = T_DefDateDisplayFormat		'11.1 added to record formats at startup.
	Private s__DateStorageFormat As String = T_DefDateStorageFormat
	
	Private b__FunnelTimelines As Boolean = B_DefFunnelTimelines
	Private b__InheritInTrees As Boolean = B_DefInheritInTrees
	Private b__AutoDelegation As Boolean = B_DefAutoDelegation
	Private b__ScanJournals As Boolean = B_DefScanJournals
	Private b__RM2Compat As Boolean = B_DefRM2Compat

	''' <summary>
	''' Initialised to the literal rather than the default constant, but the constructor overwrites
	''' it from the store anyway.
	''' </summary>
	Private b__UseCacheFiles As Boolean = True
	Private b__RefreshCacheFiles As Boolean = B_DefRefreshCacheFiles

	Private b__PersistDatabaseFile As Boolean = B_DefPersistDatabaseFile

	Private b__AccumulateAssets As Boolean = B_DefAccumulateAssets

	Private s__DictionaryFolder As String = String.Empty
	''' <summary>
	''' Three-state cache for the folder check: UseDefault means unchecked and the next failure
	''' should warn, False means a check failed already, True means the folder was found and is not
	''' checked again.
	''' </summary>
	Private b__HasDictionaryFolder As TriState = TriState.UseDefault

	''' <summary>
	''' Nothing means "not yet resolved"; the MyName getter fills it from the host's user name on
	''' first read.
	''' </summary>
	Private s__MyName As String = Nothing
	
	
	Private s__PUIBuild As String = String.Empty			            '10.1.10.

	Private o__License As clsLicense
	
	''' <summary>
	''' Hash of the current time's text when this instance is built, so it stays fixed for the life
	''' of the object.
	''' </summary>
	Private i__SessionID As Integer = Now.ToString.GetHashCode

	''' <summary>
	''' Declared WithEvents so the InitializeData, ValidateData and Submit handlers below are wired
	''' to whichever pane is assigned here.
	''' </summary>
	Private WithEvents m__OptionPane As MMNet.OptionPane = Nothing
	Private o__frmOptions As frmOptions = Nothing

#End Region '  Fields

#Region " Construction and Destruction "

	''' <summary>
	''' Loads every persisted option before the licence setup runs, and creates the host options
	''' pane last so the form can be filled from values that are already loaded.
	''' </summary>
	Friend Sub New()

		'Validation of license for compatibility mode flag is only valid if validation function set by subclient.
		
		o__License = New clsLicense(N_OutboundProduct, N_ExpiryWarningPeriod) '10.2.6 added warning period.

		b__ShowSplash = f_ReadBooleanOption(T_ShowSplash, B_DefShowSplash, "")
      
    b__PrivateStartDates = f_ReadBooleanOption(T_PrivateStartDates, B_DefPrivateStartDates, "")

		s__DateDisplayFormat = f_ReadStringOption(T_DateDisplayFormat, T_DefDateDisplayFormat, "")
		s__DateStorageFormat = f_ReadStringOption(T_DateStorageFormat, T_DefDateStorageFormat, "")

		b__FunnelTimelines = f_ReadBooleanOption(T_FunnelTimelines, B_DefFunnelTimelines, "")
		b__InheritInTrees = f_ReadBooleanOption(T_InheritInTrees, B_DefInheritInTrees, "")
		b__AutoDelegation = f_ReadBooleanOption(T_AutoDelegation, B_DefAutoDelegation, "")
		b__ScanJournals = f_ReadBooleanOption(T_ScanJournals, B_DefScanJournals, "")
		b__RM2Compat = f_ReadBooleanOption(T_RM2Compat, B_DefRM2Compat, "")
		
		b__UseCacheFiles = f_ReadBooleanOption(T_UseCacheFiles, B_DefUseCacheFiles, "")
		b__AccumulateAssets = f_ReadBooleanOption(T_AccumulateAssets, B_DefAccumulateAssets, "")

		' With no stored folder, the default is the application data folder; existence is checked
		' only later, when HasDictionaryFolder is read.
		s__DictionaryFolder = f_ReadStringOption(T_DictionaryFolder, o_G.AppDataFolder, "")
		b__HasDictionaryFolder = TriState.UseDefault

		b__PersistDatabaseFile = f_ReadBooleanOption(T_PersistDatabaseFile, B_DefPersistDatabaseFile, "")
		
		s__PUIBuild = f_ReadStringOption(T_PUIBuild, String.Empty, "")
		                       
		' Must follow the construction of o__License, because the licence setup calls methods on
		' that object.
		p_InitLicenseKey()

		' Reading the property is what creates the pane and its form; the local variable is not
		' used again.
		Dim o_Pane As MMNet.OptionPane = OptionsPane

	End Sub

	''' <summary>
	''' Releases the licence, removes the pane from the host and disposes the form, setting each
	''' field to Nothing so a second call does nothing.
	''' </summary>
	Friend Sub Destroy()
		If o__License IsNot Nothing Then
			o__License.Destroy()
			o__License = Nothing
		End If
		If m__OptionPane IsNot Nothing Then
			m__OptionPane.Delete()
			m__OptionPane = Nothing
		End If
		If o__frmOptions IsNot Nothing Then
			o__frmOptions.Dispose()
			o__frmOptions = Nothing
		End If
	End Sub

#End Region '  Construction and Destruction

#Region " OptionsPane Handling "

	''' <summary>
	''' Creates the host pane on first use, handing the host the form's window handle as a 32-bit
	''' integer and the long application name as its title. If creation throws, the error is
	''' reported, the field stays Nothing, and the next access tries again.
	''' </summary>
	Private ReadOnly Property OptionsPane As MMNet.OptionPane
		Get
			If m__OptionPane Is Nothing Then
				Try
					m__OptionPane = m_MindManager.OptionPanes.Add(OptionsForm.Handle.ToInt32, My.Resources.T_AppNameLong)
				Catch e As Exception
					m__OptionPane = Nothing
					p_HandleError("While creating OptionPane", "Title = " & My.Resources.T_AppNameLong, e)  '12.2.2 corrected error in title.
				End Try
			End If
			
			Return m__OptionPane
		
		End Get
	End Property

	''' <summary>
	''' Builds and loads the form only once; later calls return the same instance, so the pane and
	''' every event handler share one form.
	''' </summary>
	Private ReadOnly Property OptionsForm As frmOptions
		Get
			If o__frmOptions Is Nothing Then
				o__frmOptions = New frmOptions
				o__frmOptions.p_Load()
			End If
			Return o__frmOptions
		End Get
	End Property

#End Region '  OptionsPane Handling

#Region " Properties "

	''' <summary>
	''' Fixed by a constant rather than stored, so the user cannot change it.
	''' </summary>
	Friend ReadOnly Property ReadBeforeWrite As Boolean
		Get
			Return B_DefReadBeforeWrite
		End Get
	End Property

#Region " Subclient Options "

	''' <summary>
	''' Tells the licence whether the marker value already exists. If SetTrial reports a trial, the
	''' marker is written, so later runs pass True.
	''' </summary>
	Private Sub p_InitLicenseKey()                              '10.0.6 added to support validation switches.
		Dim b_IsTrial As Boolean = o__License.SetTrial(HasTellTale, N_OutboundProduct, N_TrialPeriod, N_ExpiryWarningPeriod)
		If b_IsTrial Then
			HasTellTale = True
		End If
	End Sub
	 	
	''' <summary>
	''' Reports whether the marker value is present under the host's settings key, using its length
	''' to decide.
	''' </summary>
	Private Property HasTellTale As Boolean
		Get
			If s__TellTaleKey.Length = 0 Then
				b__HasTelltale = f_ReadStringOption(f_TelltaleValue, "", "Software\Mindjet\MindManager\21\Settings").Length > 0
			End If
			Return b__HasTelltale
		End Get
		Set(ByVal b_Value As Boolean)
			' Only turning the flag on has an effect: it writes the running host version as the
			' marker's value once, and setting False never clears anything.
			If b_Value And Not b__HasTelltale Then
				p_WriteStringOption(f_TelltaleValue, f_GetRunningHostVersion(), "Software\Mindjet\MindManager\21\Settings")
				b__HasTelltale = True
			End If
		End Set
	End Property

	Private Function f_TelltaleValue() As String
		' Static, so the name is worked out once per process; the unused placeholders are passed
		' back as their own text.
		Static s_Value As String = f_Format(T_TelltaleValue, N_OutboundProduct.ToString, "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
		Return s_Value
	End Function

	Friend ReadOnly Property License As clsLicense
		Get
			Return o__License
		End Get
	End Property 

	''' <summary>
	''' A True result is cached in the static and never checked again; a False result is rechecked
	''' on every read, so a licence added later in the session is picked up.
	''' </summary>
	Friend ReadOnly Property IsLicensed As Boolean
		Get
			Static t_State As TriState = TriState.UseDefault
			If t_State <> TriState.True Then
				If License.HasUsableLicense(-1) Then 	                                  '10.0.6 changed to protect against trial if not configured.
					t_State = TriState.True
				Else
					t_State = TriState.False
				End If
			End If
			
			Return t_State = TriState.True
		End Get
	End Property 

#End Region '  Subclient Options

	''' <summary>
	''' Like the other persisted setters below, it writes to the store only when the value differs,
	''' so assigning the current value costs nothing.
	''' </summary>
	Friend Property ShowSplash As Boolean
		Get
			Return b__ShowSplash
		End Get
		Set(ByVal b_On As Boolean)
			If b_On <> b__ShowSplash Then
				b__ShowSplash = b_On
				p_WriteBooleanOption(T_ShowSplash, b__ShowSplash, "")
			End If
		End Set
	End Property

	Friend ReadOnly Property ShowToolTips As Boolean
		Get
			Return True
		End Get
	End Property

	Friend ReadOnly Property ForceSplash As Boolean                 '10.2.5 changed to read-only.
		Get
			' Uses Or, not OrElse, so both conditions are always evaluated. The splash is forced
			' if the licence carries a purchase warning or per-user initialisation is not ready,
			' whatever ShowSplash says.
			Return o__License.HasPurchaseWarning Or Not o_G.PerUserInit.Ready 'Notifies Compaibility mode, Inherited Tree watch assets, etc.
		End Get
	End Property

	''' <summary>
	''' Lazily takes the host's user name with surrounding spaces trimmed; a blank name falls back
	''' to a resource string, so the result is never empty.
	''' </summary>
	Friend Property MyName As String
		Get
			
			If s__MyName Is Nothing Then
				s__MyName = Trim(m_MindManager.Options.UserName)
				If s__MyName.Length = 0 Then
					s__MyName = My.Resources.T_AssetNameMe
				End If
			End If
			
			Return s__MyName
			
		End Get
		Set(ByVal s_Value As String)
			' An empty value resets the cache to Nothing, so the next read fetches the host name
			' again. This setter never writes to the store.
			If s_Value.Length = 0 Then
				s__MyName = Nothing
			Else
				s__MyName = s_Value
			End If
		End Set
	End Property                                 

	Friend Property PrivateStartDates As Boolean
		Get
			Return b__PrivateStartDates
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__PrivateStartDates Then
				b__PrivateStartDates = b_Value
				p_WriteBooleanOption(T_PrivateStartDates, b__PrivateStartDates, "")
			End If
		End Set
	End Property

	Friend Property DateDisplayFormat As String
		Get
			Return s__DateDisplayFormat
		End Get
		Set(ByVal s_Value As String)
			If s_Value <> s__DateDisplayFormat Then
				s__DateDisplayFormat = s_Value
				p_WriteStringOption(T_DateDisplayFormat, s__DateDisplayFormat, "")
			End If
		End Set
	End Property

	Friend Property DateStorageFormat As String
		Get
			Return s__DateStorageFormat
		End Get
		Set(ByVal s_Value As String)
			If s_Value <> s__DateStorageFormat Then
				s__DateStorageFormat = s_Value
				p_WriteStringOption(T_DateStorageFormat, s__DateStorageFormat, "")
			End If
		End Set
	End Property

	Friend Property FunnelTimelines As Boolean
		Get
			Return b__FunnelTimelines
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__FunnelTimelines Then
				b__FunnelTimelines = b_Value
				p_WriteBooleanOption(T_FunnelTimelines, b__FunnelTimelines, "")
			End If
		End Set
	End Property

	Friend Property InheritInTrees As Boolean
		Get
			Return b__InheritInTrees
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__InheritInTrees Then
				b__InheritInTrees = b_Value
				p_WriteBooleanOption(T_InheritInTrees, b__InheritInTrees, "")
			End If
		End Set
	End Property

	Friend Property AutoDelegation As Boolean
		Get
			Return b__AutoDelegation
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__AutoDelegation Then
				b__AutoDelegation = b_Value
				p_WriteBooleanOption(T_AutoDelegation, b__AutoDelegation, "")
			End If
		End Set
	End Property
	
	Friend Property ScanJournals As Boolean
		Get
			Return b__ScanJournals
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__ScanJournals Then
				b__ScanJournals = b_Value
				p_WriteBooleanOption(T_ScanJournals, b__ScanJournals, "")
			End If 
		End Set
	End Property

	Friend Property RM2Compat As Boolean
		Get
			Return b__RM2Compat
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__RM2Compat Then
				b__RM2Compat = b_Value
				p_WriteBooleanOption(T_RM2Compat, b__RM2Compat, "")
			End If 
		End Set
	End Property

	''' <summary>
	''' The first check shows a warning if the folder is missing; a later check after a failure runs
	''' silently because the saved state is False, not UseDefault. Example: missing folder gives a
	''' warning on the first read, then silent False reads until the folder appears or the setter
	''' resets the state.
	''' </summary>
	Friend ReadOnly Property HasDictionaryFolder As Boolean
		Get
			If b__HasDictionaryFolder <> TriState.True Then
				Dim t_Verbose As TriState = b__HasDictionaryFolder
				' Set to False before the check so a failed check leaves the state at False, which
				' makes the next check run silently.
				b__HasDictionaryFolder = TriState.False
				If f_HasDictionaryFolder(s__DictionaryFolder, t_Verbose = TriState.UseDefault) Then
					b__HasDictionaryFolder = TriState.True
				End If
			End If
			Return f_TristateToBool(b__HasDictionaryFolder)
		End Get
	End Property

	''' <summary>
	''' Treats blank or whitespace-only paths as missing. With b_Verbose set, it shows the resource
	''' message, which is formatted with a line break and the trimmed path.
	''' </summary>
	Private Function f_HasDictionaryFolder(ByVal s_DictionaryFolder As String, ByVal b_Verbose As Boolean) As Boolean
		Dim b_HasFolder As Boolean = False
		s_DictionaryFolder = s_DictionaryFolder.Trim
		If s_DictionaryFolder.Length > 0 Then
			If IO.Directory.Exists(s_DictionaryFolder) Then
				b_HasFolder = True
			End If
		End If
		If Not b_HasFolder And b_Verbose Then
			f_MessageBox(String.Format(My.Resources.T_ErrorAssetDictionary, vbCrLf, s_DictionaryFolder), MsgBoxStyle.Exclamation)
		End If
		Return b_HasFolder
	End Function
	
	Friend Property DictionaryFolder As String
		Get
			' Reading HasDictionaryFolder here runs the cached folder check, which may show the
			' one-time warning; the stored path is returned either way.
			If Not HasDictionaryFolder Then
			
			End If
			Return s__DictionaryFolder 
		End Get
		Set(ByVal s_Value As String)
			' Unlike the form check in ValidateOptionsForm, this comparison is case-sensitive, so
			' a case-only change still moves the dictionaries.
			If s_Value <> s__DictionaryFolder Then
				' Order matters: pending changes are saved, then copied to the new folder, then
				' the loaded dictionaries are discarded before the path changes. Copying first
				' would copy stale data, and discarding first would lose unsaved work.
				o_G.AssetDictionaries.SaveIfScheduled(True)            '12.2.2 added to save before copying.
				o_G.AssetDictionaries.CopyTo(s_Value)
				o_G.AssetDictionaries.Discard()
				s__DictionaryFolder = s_Value
				' Reset to UseDefault so the next check of the new folder warns if it is missing.
				b__HasDictionaryFolder = TriState.UseDefault
				p_WriteStringOption(T_DictionaryFolder, s__DictionaryFolder, "")
			End If
		End Set
	End Property

	Friend Property PUIBuild As String
		Get
			Return s__PUIBuild
		End Get
		Set(ByVal s_Value As String)
			If s_Value <> s__PUIBuild Then
				s__PUIBuild = s_Value
				p_WriteStringOption(T_PUIBuild, s__PUIBuild, "")
			End If
		End Set
	End Property

	Friend ReadOnly Property SessionID As Integer
		Get
			Return i__SessionID
		End Get
	End Property
	
	Friend Property UseCacheFiles As Boolean
		Get
			Return b__UseCacheFiles
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__UseCacheFiles Then
				b__UseCacheFiles = b_Value
				p_WriteBooleanOption(T_UseCacheFiles, b__UseCacheFiles, "")  '10.4.2 corrected.
			End If
		End Set
	End Property

	''' <summary>
	''' Kept only in memory; it is neither read in the constructor nor written to the store.
	''' </summary>
	Friend Property RefreshCacheFiles As Boolean 
		Get
			Return b__RefreshCacheFiles
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__RefreshCacheFiles Then
				b__RefreshCacheFiles = b_Value
			End If
		End Set
	End Property

	Friend Property PersistDatabaseFile As Boolean
		Get
			Return b__PersistDatabaseFile
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__PersistDatabaseFile Then
				b__PersistDatabaseFile = b_Value
				p_WriteBooleanOption(T_PersistDatabaseFile, b__PersistDatabaseFile, "")
			End If
		End Set
	End Property

	Friend Property AccumulateAssets As Boolean
		Get
			Return b__AccumulateAssets
		End Get
		Set(ByVal b_Value As Boolean)
			If b_Value <> b__AccumulateAssets Then
				b__AccumulateAssets = b_Value
				p_WriteBooleanOption(T_AccumulateAssets, b__AccumulateAssets, "")
			End If
		End Set
	End Property

	Friend ReadOnly Property PersistDatabaseContent As Boolean
		Get
			' Always False whatever PersistDatabaseFile holds; And still evaluates the property.
			Return False And PersistDatabaseFile
		End Get
	End Property

	Friend ReadOnly Property HasReleaseNotes As Boolean
		Get
			' Or evaluates both sides, so the release-notes file lookup runs here even when a page
			' URL exists.
			Return VendorReleaseNotesPage.Length > 0 Or VendorReleaseNotesFile.Length > 0
		End Get
	End Property

	Friend ReadOnly Property VendorReleaseNotesPage As String
		Get
			Return f_Format(My.Resources.T_VendorReleaseNotesPage_OLY, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
		End Get
	End Property

	Friend ReadOnly Property VendorReleaseNotesFile As String
		Get
			' Static, so the file lookup happens once per process and its result, including an
			' empty one, is reused.
			Static s_Value As String = f_VendorReleaseNotesFile()
			Return s_Value
		End Get
		
	End Property

	''' <summary>
	''' Returns the formatted path itself, not the value f_LocateFile gives back, and returns an
	''' empty string when the path is blank or cannot be located.
	''' </summary>
	Private Function f_VendorReleaseNotesFile() As String
		Dim s_FileName As String = ""
		Dim s_Path As String = f_Format(My.Resources.T_VendorReleaseNotesFile, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
		If s_Path.Length > 0 Then
			If f_LocateFile(s_Path).Length > 0 Then
				s_FileName = s_Path
			End If
		End If
		Return s_FileName
	End Function

	Friend ReadOnly Property CanCheckForUpdates As Boolean
		Get
			Return My.Resources.T_VendorUpdatePage_OLY.Length > 0 ' changed to vendor-specifc URL.
		End Get
	End Property

	''' <summary>
	''' The static starts at -1 and is set only when the home page can be reached: 0 if the update
	''' page also responds, 1 if it does not. If checking is off, the home URL is blank, or the home
	''' page fails, it stays -1, and the next read tries the network again.
	''' </summary>
	Friend ReadOnly Property UpdatesAvailable As Integer
		Get
			Static i_Value As Integer = -1
			If i_Value < 0 Then
				If CanCheckForUpdates Then
					Dim s_Home As String = f_Format(My.Resources.T_VendorHomePage_OLY, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%")
					' The build string's dots become hyphens before it is passed as the first
					' argument; for example, build 1.2.3 is passed as 1-2-3.
					Dim s_Update As String = f_Format(My.Resources.T_VendorUpdatePage_OLY, f_GetAppBuildAsString.Replace(".", "-"), "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
					If s_Home.Length > 0 Then
						If f_ReadURL(s_Home) Then
							If f_ReadURL(s_Update) Then
								i_Value = 0
							Else
								i_Value = 1
							End If
						End If
					End If
				End If
			End If
			Return i_Value
		End Get
	End Property

	Private Function f_ReadURL(ByVal s_URL As String) As Boolean
		Dim b_Read As Boolean = False
		Dim o_Response As Net.HttpWebResponse = Nothing
		Dim o_Request As Net.HttpWebRequest = Nothing
		If s_URL.ToLower.StartsWith("www.") Then s_URL = "http://" & s_URL
		Try
			o_Request = Net.WebRequest.Create(s_URL)
			o_Response = o_Request.GetResponse
			b_Read = True
		Catch e As Net.WebException
			b_Read = False
			' An error status still carries a response, which is closed here to release the
			' connection.
			If e.Response IsNot Nothing Then e.Response.Close()
		Catch e As Exception
			b_Read = False
		End Try
		' Closed after the Try, so a successful response is released whatever happened.
		If o_Response IsNot Nothing Then
			o_Response.Close()
			o_Response = Nothing
		End If
		If o_Request IsNot Nothing Then
			o_Request = Nothing
		End If
		Return b_Read
	End Function


  Friend ReadOnly Property VendorHomePage As String
    Get
      ' Each vendor link below is built from its resource template and trimmed, and is worked out
      ' again on every read.
      Return f_Format(My.Resources.T_VendorHomePage_OLY, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
    End Get
  End Property

	Friend ReadOnly Property VendorPurchasePage As String
		Get
			Return f_Format(My.Resources.T_VendorPurchasePage_OLY, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
		End Get
	End Property

	Friend ReadOnly Property VendorPurchaseFile As String
		Get
			' Always empty, so no purchase file is offered.
			Return String.Empty                                     '10.4.4 no task file.
		End Get
	End Property 

	Friend ReadOnly Property VendorHelpPage As String
		Get
			Return f_Format(My.Resources.T_VendorHelpPage_OLY, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
		End Get
	End Property

	Friend ReadOnly Property VendorHelpFile As String
		Get
			Return f_Format(My.Resources.T_VendorHelpFile, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
		End Get
	End Property

	Friend ReadOnly Property VendorTutorialsPage As String 
		Get
			Return f_Format(My.Resources.T_VendorTutorialsPage_OLY, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
		End Get
	End Property

	Friend ReadOnly Property VendorTutorialsFile As String 
		Get	
			Return f_Format(My.Resources.T_VendorTutorialsFile, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
		End Get
	End Property

	Friend ReadOnly Property VendorSupportPage As String
		Get
			Return f_Format(My.Resources.T_VendorSupportPage_OLY, "%1%", "%2%", "%3%", "%4%", "%5%", "%6%", "%7%", "%8%", "%9%").Trim
		End Get
	End Property

	Friend ReadOnly Property VendorSupportFile As String
		Get
			Return String.Empty
		End Get
	End Property
	
#End Region '  Properties

#Region " Event Handlers "

	''' <summary>
	''' The host asks for data each time the pane is shown, so the form is refilled from the current
	''' property values.
	''' </summary>
	Private Sub m_OptionPane_InitializeData(ByVal pOptionPane As MMNet.OptionPane) Handles m__OptionPane.InitializeData
		InitialiseOptionsForm(OptionsForm, False)
	End Sub

	''' <summary>
	''' Sets IsInitialising around the updates so the form can tell these programmatic changes apart
	''' from user edits. In defaults mode the folder text box is left as it is, because there is no
	''' default constant for it here.
	''' </summary>
	Friend Sub InitialiseOptionsForm(ByRef o_Form As frmOptions, ByVal b_ToDefaults As Boolean)
		With o_Form
			.IsInitialising = True
			If b_ToDefaults Then
				.chkShowSplash.Checked = B_DefShowSplash
				.chkPrivateStartDates.Checked = B_DefPrivateStartDates
				.chkFunnelTimelines.Checked = B_DefFunnelTimelines
				.chkInheritInTrees.Checked = B_DefInheritInTrees
				.chkAutoDelegation.Checked = B_DefAutoDelegation
				.chkScanJournals.Checked = B_DefScanJournals
				.chkRM2Compat.Checked = B_DefRM2Compat
				.chkUseCacheFiles.Checked = B_DefUseCacheFiles
				.chkRefreshCacheFiles.Checked = B_DefRefreshCacheFiles
				.chkPersistDatabaseFile.Checked = B_DefPersistDatabaseFile
				.chkAccumulateAssets.Checked = B_DefAccumulateAssets
			Else
				.chkShowSplash.Checked = ShowSplash
				.chkPrivateStartDates.Checked = PrivateStartDates
				.chkFunnelTimelines.Checked = FunnelTimelines		
				.chkInheritInTrees.Checked = InheritInTrees			
				.chkAutoDelegation.Checked = AutoDelegation
				.chkScanJournals.Checked = ScanJournals
				.chkRM2Compat.Checked = RM2Compat
				.chkUseCacheFiles.Checked = UseCacheFiles
				.chkRefreshCacheFiles.Checked = RefreshCacheFiles
				.chkPersistDatabaseFile.Checked = PersistDatabaseFile
				.chkAccumulateAssets.Checked = AccumulateAssets
				.txtDictionaryFolder.Text = DictionaryFolder
			End If
			.IsInitialising = False
		End With
	End Sub

	''' <summary>
	''' CBool turns TriState.True (-1) and UseDefault (-2) into True, and ValidateOptionsForm
	''' returns only those two, so the pane is always accepted.
	''' </summary>
	Private Sub m_OptionPane_ValidateData(ByVal pOptionPane As MMNet.OptionPane, ByRef pIsValid As Boolean) Handles m__OptionPane.ValidateData
		pIsValid = CBool(ValidateOptionsForm(OptionsForm, True))
	End Sub

	''' <summary>
	''' Returns TriState.True if any form value differs from the current option, and UseDefault if
	''' nothing changed. With b_Saving set, a missing folder only shows the warning; the check's
	''' result is discarded, so it does not block saving.
	''' </summary>
	Friend Function ValidateOptionsForm(ByRef o_Form As frmOptions, ByVal b_Saving As Boolean) As TriState
		Dim t_IsValid As TriState = TriState.UseDefault
		With o_Form
		
			'No validation necessary.
		
			If b_Saving Then
				f_HasDictionaryFolder(.txtDictionaryFolder.Text.Trim, True)
			End If

			' UseDefault is -2, a nonzero value, so it converts to True and this block always
			' runs.
			If t_IsValid Then
				t_IsValid = TriState.True
				' And evaluates every comparison, so reading DictionaryFolder here also runs the
				' folder check. The folder text is compared trimmed and ignoring case.
				If ShowSplash = .chkShowSplash.Checked _
				 And PrivateStartDates = .chkPrivateStartDates.Checked _
				 And FunnelTimelines = .chkFunnelTimelines.Checked _
				 And InheritInTrees = .chkInheritInTrees.Checked _
				 And AutoDelegation = .chkAutoDelegation.Checked _
				 And ScanJournals = .chkScanJournals.Checked _
				 And RM2Compat = .chkRM2Compat.Checked _
				 And UseCacheFiles = .chkUseCacheFiles.Checked _
				 And RefreshCacheFiles = .chkRefreshCacheFiles.Checked _
				 And PersistDatabaseFile = .chkPersistDatabaseFile.Checked _
				 And AccumulateAssets = .chkAccumulateAssets.Checked _
				 And DictionaryFolder.Trim.ToUpper = .txtDictionaryFolder.Text.Trim.ToUpper Then
					t_IsValid = TriState.UseDefault 'no options have changed.
				End If
			End If
		End With		
		Return t_IsValid
	End Function

	Private Sub m_OptionPane_Submit(ByVal pOptionPane As MMNet.OptionPane) Handles m__OptionPane.Submit
		SubmitOptionsForm(OptionsForm)
	End Sub

	''' <summary>
	''' Each assignment goes through the property setter, so only changed values are stored, and a
	''' new folder triggers the dictionary copy. The active map is told last, after all values are
	''' in place.
	''' </summary>
	Friend Sub SubmitOptionsForm(ByRef o_Form As frmOptions)
		With o_Form
			.IsInitialising = True
			ShowSplash = .chkShowSplash.Checked
			PrivateStartDates = .chkPrivateStartDates.Checked
			FunnelTimelines = .chkFunnelTimelines.Checked
			InheritInTrees = .chkInheritInTrees.Checked
			AutoDelegation = .chkAutoDelegation.Checked
			ScanJournals = .chkScanJournals.Checked
			RM2Compat = .chkRM2Compat.Checked
			UseCacheFiles = .chkUseCacheFiles.Checked
			RefreshCacheFiles = .chkRefreshCacheFiles.Checked
			PersistDatabaseFile = .chkPersistDatabaseFile.Checked
			AccumulateAssets = .chkAccumulateAssets.Checked
			DictionaryFolder = .txtDictionaryFolder.Text.Trim
			If o_G.Maps.HasActiveMap Then o_G.Maps.ActiveMap.Notify(clsMap.enumMapNotification.edn_OptionsUpdated, Nothing)
			.IsInitialising = False
		End With
		
	End Sub
	
#End Region '  Event Handlers

#Region " Diagnostics "

	''' <summary>
	''' Appends a bordered two-column HTML table with one row per setting to the caller's builder,
	''' covering environment, licence, initialisation and option values.
	''' </summary>
	Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder)
		
		sb_Dump.AppendLine(String.Format(  "<p>If requested, please save this HTML file and attach it to an email to support</p>", o_G.Options.SessionID.ToString))
		sb_Dump.AppendLine("<table border=""1"" cellspacing=""0"" cellpadding=""3"">")
		sb_Dump.AppendLine("<tr><td><b>Setting</b></td><td><b>Value</b></td></tr>")				
		sb_Dump.AppendLine(f_OptionLine(   "f_GetAppBuild()", f_GetAppBuildAsString))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetAppVersionAsString()", f_GetAppVersionAsString))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetAssemblyPath()", f_GetAssemblyPath))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetHostBase()", f_GetHostBase))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetMMLocalLibraryDirectory()", f_GetMMLocalLibraryDirectory))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetRunningHostVersion()", f_GetRunningHostVersion))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetTargetHostEdition()", f_GetTargetHostEdition))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetWindowsLanguageName()", f_GetWindowsLanguageName))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetWinVersion()", f_GetWinVersion))

		sb_Dump.AppendLine(f_OptionLine(   "f_GetLoadBehaviour(HKLM)", f_GetLoadBehaviour(Microsoft.Win32.Registry.LocalMachine)))
		sb_Dump.AppendLine(f_OptionLine(   "f_GetLoadBehaviour(HKCU)", f_GetLoadBehaviour(Microsoft.Win32.Registry.CurrentUser)))

		sb_Dump.AppendLine(f_OptionLine(   "o_G.AppDataFolder", o_G.AppDataFolder.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "o_G.TempFolder", o_G.TempFolder.ToString))
			   
		sb_Dump.AppendLine(f_OptionLine(   "Options.AccumulateAssets", AccumulateAssets.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.AutoDelegation", AutoDelegation.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.CanCheckForUpdates", CanCheckForUpdates.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.PrivateStartDates", PrivateStartDates.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.DateDisplayFormat", DateDisplayFormat.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.DateStorageFormat", DateStorageFormat.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.HasDictionaryFolder", HasDictionaryFolder.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.DictionaryFolder", DictionaryFolder.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.ForceSplash", ForceSplash.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.FunnelTimelines", FunnelTimelines.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.HasReleaseNotes", HasReleaseNotes.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.InheritInTrees", InheritInTrees.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.IsLicensed", IsLicensed.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.ExpiryDate", License.ExpiryDate.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.HasFormatError", License.HasFormatError.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.HasUsableLicense", License.HasUsableLicense(-1).ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.InboundProduct", License.InboundProduct.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.KeyRole", License.KeyRole.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.KeyRoleAsString", License.KeyRoleAsString.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.KeyText", License.KeyText.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.LicenseStatus", License.LicenseStatus.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.License.LicenseStatusAsString", License.LicenseStatusAsString.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.MyName", MyName.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.PersistDatabaseContent", PersistDatabaseContent.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.PUIBuild", PUIBuild.ToString))
		' The only row whose value is passed as ready-made HTML, so the log's markup is kept
		' rather than escaped.
		sb_Dump.AppendLine(f_OptionLine(   "o_G.PerUserInit.InitialisationLog", o_G.PerUserInit.GetInitialisationLog(True).ToString, True))
		sb_Dump.AppendLine(f_OptionLine(   "o_G.PerUserInit.Ready", o_G.PerUserInit.Ready.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "o_G.PerUserInit.SourcePackageDir", o_G.PerUserInit.SourcePackageDir.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.ReadBeforeWrite", ReadBeforeWrite.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.RefreshCacheFiles", RefreshCacheFiles.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.RM2Compat", RM2Compat.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.SessionID", SessionID.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.ShowSplash", ShowSplash.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorHomePage", VendorHomePage.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorHelpFile", VendorHelpFile.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorHelpPage", VendorHelpPage.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorPurchaseFile", VendorPurchaseFile.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorPurchasePage", VendorPurchasePage.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorSupportFile", VendorSupportFile.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorSupportPage", VendorSupportPage.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorReleaseNotesFile", VendorReleaseNotesFile.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorReleaseNotesPage", VendorReleaseNotesPage.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorTutorialsFile", VendorTutorialsFile.ToString))
		sb_Dump.AppendLine(f_OptionLine(   "Options.VendorTutorialsPage", VendorTutorialsPage.ToString))
		sb_Dump.AppendLine("</table><p></p>")	 'Whitespace isolates inner table from following data in HTML.		
	End Sub

	''' <summary>
	''' Always HTML-encodes the name, and encodes the value unless b_ValueIsHTML is set. The
	''' trailing non-breaking space keeps the name cell from collapsing when it is empty.
	''' </summary>
	Private Function f_OptionLine(ByVal s_Name As String, ByVal s_Value As String, Optional ByVal b_ValueIsHTML As Boolean = False) As String
		Dim s_Line As String
		If b_ValueIsHTML Then
			s_Line = String.Format(  "<tr><td>{0}&nbsp;</td><td>{1}</td></tr>", System.Web.HttpUtility.HtmlEncode(s_Name), s_Value)
		Else
			s_Line = String.Format(  "<tr><td>{0}&nbsp;</td><td>{1}</td></tr>", System.Web.HttpUtility.HtmlEncode(s_Name), System.Web.HttpUtility.HtmlEncode(s_Value))
		End If
		Return s_Line 
	End Function

#End Region '  Diagnostics

End Class
