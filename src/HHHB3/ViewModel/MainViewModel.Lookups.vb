' Loads the lookup tables (tags, persons, receivers, transaction statuses and settings) from the
' Entity Framework context dbo into each set's Local observable collection, and exposes them as
' ListCollectionViews for binding. Most tables get two views over the same collection: an
' unfiltered one and an "_Aktiv" one filtered by Filters.ObjAktiv. CollectionChanged handlers move
' the current item and reapply filter and sort after each change. Settings are chosen by machine
' name and created when missing. The theme part applies accent, theme and icon set to both MahApps
' and Fluent, saves the choices in the registry, and depends on ThemesLoad having run first.
Imports HHHB3.HHHB3.Code
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports GeneralHelpersVb
Imports MahApps.Metro
Imports System.Data.Entity
Imports System.IO
Imports System.Linq
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports GalaSoft.MvvmLight.Messaging
Imports GalaSoft.MvvmLight.Ioc
Imports System.Data.Entity.Core.Objects

Namespace HHHB3.ViewModel
	Partial Public Class MainViewModel
		Inherits ViewModelBase

#Region "variable decalration"
		''' <summary>
		''' Each "_Aktiv" view is built over the same collection as its unfiltered partner, so an
		''' edit made through either view is seen by both.
		''' </summary>
		Private _Tags As ListCollectionView
		Private _Tags_Aktiv As ListCollectionView
		Private _Persons As ListCollectionView
		Private _Persons_Aktiv As ListCollectionView
		Private _Settings As ListCollectionView

		Private _Receivers As ListCollectionView
		Private _Receivers_Aktiv As ListCollectionView

		'-----------------------------
		Private m_AccentColors As List(Of AccentColorMenuData)
		Private m_AppThemes As List(Of AppThemeMenuData)

		''' <summary>
		''' Merged resource dictionary found by ThemesLoad; current_imageset swaps its Source to
		''' change the icons.
		''' </summary>
		Private v_imageset_current As ResourceDictionary

		''' <summary>
		''' The setters fill these two fields, but the getters read the live style from ThemeManager
		''' instead.
		''' </summary>
		Private v_current_theme_color As AppThemeMenuData
		Private v_current_accent_color As AccentColorMenuData
		Private v_current_imageset As cls_imageset

		Private _TransStatus As ListCollectionView
		Private _TransStatus_Aktiv As ListCollectionView
#End Region

#Region "Entityframework"
#End Region

#Region "Category"

		''' <summary>
		''' If the dialog returns Nothing (for example on cancel), the existing symbol is kept.
		''' </summary>
		Private Sub CategoryImage(ByVal v_cat As category_v01)
			If v_cat IsNot Nothing Then
				Dim tmpStream As Byte()
				tmpStream = mod_help.get_symbol_from_dialog()
				If (tmpStream IsNot Nothing) Then
					v_cat.symbol = tmpStream
				End If
			End If
		End Sub

		''' <summary>
		''' A category can be deleted only when it is not Nothing and all four related collections
		''' (budget categories, transaction templates, transaction links and subcategories) are
		''' empty. The first non-empty collection found returns False, so the order of the checks
		''' does not change the result.
		''' </summary>
		Private Function CategoryCanDelete(ByVal v_cat As category_v01) As Boolean
			If v_cat Is Nothing Then
				Return False
			End If
			With v_cat
				If .nv_category_2_budcat.Count > 0 Then
					Return False
				ElseIf .nv_cat_2_transtemp.Count > 0 Then
					Return False
				ElseIf .nv_cat_trans2kat.Count > 0 Then
					Return False
				ElseIf .nv_subcats.Count > 0 Then
					Return False
				End If
			End With
			Return True
		End Function
#End Region

#Region "Tags"
		''' <summary>
		''' WithEvents rewires the CollectionChanged handler when TagsLoad replaces this field with
		''' the context's Local collection.
		''' </summary>
		Private WithEvents __tags As ObservableCollection(Of tags_v01) = New ObservableCollection(Of tags_v01)
		Public Property Tags() As ListCollectionView
			Get
				Return _Tags
			End Get
			Set(ByVal value As ListCollectionView)
				_Tags = value
			End Set
		End Property

		Public Property Tags_Aktiv() As ListCollectionView
			Get
				Return _Tags_Aktiv
			End Get
			Set(ByVal value As ListCollectionView)
				_Tags_Aktiv = value
			End Set
		End Property

		''' <summary>
		''' Loading the set fills dbo.m_tags_v01.Local, and both views are built over that Local
		''' collection. This method must therefore run before GetTagBezeichnungById or
		''' GetTagSymbolById, which search __tags.
		''' </summary>
		Private Sub TagsLoad()
			__tags.Clear()
			dbo.m_tags_v01.Load()
			__tags = dbo.m_tags_v01.Local

			Tags = New ListCollectionView(__tags)
			Tags_Aktiv = New ListCollectionView(__tags)
			Tags_Aktiv.Filter = New Predicate(Of Object)(AddressOf Filters.ObjAktiv)
		End Sub

		''' <summary>
		''' After any change, the current item moves forward, or back when it is already at the end.
		''' This keeps a valid selection after an item is added or removed.
		''' </summary>
		Private Sub __tags_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles __tags.CollectionChanged
			If (Me.Tags IsNot Nothing) Then
				If Not (Me.Tags.MoveCurrentToNext()) Then
					Me.Tags.MoveCurrentToPrevious()
				End If
			End If
			If (Me.Tags_Aktiv IsNot Nothing) Then
				If Not (Me.Tags_Aktiv.MoveCurrentToNext()) Then
					Me.Tags_Aktiv.MoveCurrentToPrevious()
				End If
				' Setting Filter again makes the view refresh, so changed items are checked
				' against the filter again. A ListCollectionView throws if it is refreshed during
				' an AddNew or EditItem transaction, so this step is skipped then.
				If Not (Me.Tags_Aktiv.IsAddingNew Or Me.Tags_Aktiv.IsEditingItem) Then
					Me.Tags_Aktiv.Filter = AddressOf Filters.ObjAktiv
				End If
			End If
		End Sub

		''' <summary>
		''' Gibt Tag-Bezeichnung anhand der ID zurück
		''' </summary>
		''' <param name="vTagId">Id des Tags, dessen Bezeichnung zurückgegeben werden soll</param>
		Public Function GetTagBezeichnungById(ByVal vTagId As Integer) As String
			' An id of 0 gives String.Empty, while an id that is not loaded gives Nothing. For
			' example, 0 returns "" and an unknown 7 returns Nothing.
			If vTagId = 0 Then Return String.Empty
			Dim result = __tags.Where(Function(w As tags_v01) w.tag_id = vTagId).FirstOrDefault
			If result IsNot Nothing Then
				Return result.bezeichnung
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Gibt Tag-Symbol als Byte-Array anhand der ID zurueck
		''' </summary>
		''' <param name="vTagId">ID des Tag</param>
		Public Function GetTagSymbolById(ByVal vTagId As Integer) As Byte()
			' Returns the entity's symbol_ever property. An id of 0 and an unknown id both give
			' Nothing.
			If vTagId = 0 Then Return Nothing
			Dim result = __tags.Where(Function(w As tags_v01) w.tag_id = vTagId).FirstOrDefault
			If result IsNot Nothing Then
				Return result.symbol_ever
			Else
				Return Nothing
			End If
		End Function


		''' <summary>
		''' Works like CategoryImage: a Nothing result from the dialog leaves the current symbol
		''' unchanged.
		''' </summary>
		Private Sub TagImage(ByVal v_tag As tags_v01)
			If v_tag IsNot Nothing Then
				Dim tmpStream As Byte()
				tmpStream = mod_help.get_symbol_from_dialog()
				If (tmpStream IsNot Nothing) Then
					v_tag.symbol = tmpStream
				End If
			End If
		End Sub
#End Region

#Region "Persons"
		Private WithEvents __persons As ObservableCollection(Of person_v01) = New ObservableCollection(Of person_v01)
		Public Property Persons() As ListCollectionView
			Get
				Return _Persons
			End Get
			Set(ByVal value As ListCollectionView)
				_Persons = value
			End Set
		End Property

		Public Property Persons_Aktiv() As ListCollectionView
			Get
				Return _Persons_Aktiv
			End Get
			Set(ByVal value As ListCollectionView)
				_Persons_Aktiv = value
			End Set
		End Property

		''' <summary>
		''' Works like TagsLoad, but the active view is also sorted by bezeichnung, ascending.
		''' </summary>
		Private Sub PersonenLoad()
			__persons.Clear()
			dbo.m_person_v01.Load()
			__persons = dbo.m_person_v01.Local

			Persons = New ListCollectionView(__persons)
			Persons_Aktiv = New ListCollectionView(__persons)
			Persons_Aktiv.Filter = New Predicate(Of Object)(AddressOf Filters.ObjAktiv)
			Persons_Aktiv.SortDescriptions.Add(New ComponentModel.SortDescription("bezeichnung", ComponentModel.ListSortDirection.Ascending))
			Persons_Aktiv.LiveSortingProperties.Add("bezeichnung")
		End Sub

		''' <summary>
		''' Works like the tag handler. The sort list is cleared before the sort is added again, so
		''' repeated changes do not stack duplicate sort descriptions.
		''' </summary>
		Private Sub __persons_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles __persons.CollectionChanged
			If (Me.Persons IsNot Nothing) Then
				If Not (Me.Persons.MoveCurrentToNext()) Then
					Me.Persons.MoveCurrentToPrevious()
				End If
			End If
			If (Me.Persons_Aktiv IsNot Nothing) Then
				If Not (Me.Persons_Aktiv.MoveCurrentToNext()) Then
					Me.Persons_Aktiv.MoveCurrentToPrevious()
				End If
				If Not (Me.Persons_Aktiv.IsAddingNew Or Me.Persons_Aktiv.IsEditingItem) Then
					Me.Persons_Aktiv.Filter = AddressOf Filters.ObjAktiv
					Me.Persons_Aktiv.SortDescriptions.Clear()
					Me.Persons_Aktiv.SortDescriptions.Add(New ComponentModel.SortDescription("bezeichnung", ComponentModel.ListSortDirection.Ascending))
				End If
			End If
		End Sub

		''' <summary>
		''' Gibt Personenbezeichnung zu einer ID zurück
		''' </summary>
		''' <param name="vPersId">ID der Person</param>
		Public Function GetPersonBezeichnungById(ByVal vPersId As Integer) As String
			' Returns String.Empty for id 0 and Nothing for an id that is not in the loaded
			' collection.
			If vPersId = 0 Then Return String.Empty
			Dim result = __persons.Where(Function(w As person_v01) w.pers_id = vPersId).FirstOrDefault
			If result IsNot Nothing Then
				Return result.bezeichnung
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Gibt Personensymbol als Byte Array zu einer ID zurück
		''' </summary>
		''' <param name="vPersId">ID der Person</param>
		Public Function GetPersonSymbolById(ByVal vPersId As Integer) As Byte()
			' Search-based like GetTagSymbolById, so PersonenLoad must have run first.
			If vPersId = 0 Then Return Nothing
			Dim result = __persons.Where(Function(w As person_v01) w.pers_id = vPersId).FirstOrDefault
			If result IsNot Nothing Then
				Return result.symbol_ever
			Else
				Return Nothing
			End If
		End Function


		''' <summary>
		''' A cancelled dialog, which yields Nothing, keeps the existing symbol.
		''' </summary>
		Private Sub PersonImage(ByVal v_person As person_v01)
			If v_person IsNot Nothing Then
				Dim tmpStream As Byte()
				tmpStream = mod_help.get_symbol_from_dialog()
				If (tmpStream IsNot Nothing) Then
					v_person.symbol = tmpStream
				End If
			End If
		End Sub

#End Region

#Region "Settings"
		Private WithEvents __settings As ObservableCollection(Of settings) = New ObservableCollection(Of settings)
		''' <summary>
		''' This view is private; bindings reach the chosen row only through SettingsCurrent.
		''' </summary>
		Private Property Settings() As ListCollectionView
			Get
				Return _Settings
			End Get
			Set(ByVal value As ListCollectionView)
				_Settings = value
			End Set
		End Property

		Private v_settingscurrent As settings
		Public Property SettingsCurrent() As settings
			Get
				Return v_settingscurrent
			End Get
			Set(ByVal value As settings)
				v_settingscurrent = value
				RaisePropertyChanged("SettingsCurrent")
			End Set
		End Property


		''' <summary>
		''' With an empty table, a new row is created at once. Otherwise the first row whose
		''' computername equals Environment.MachineName is used; if several rows match, the first
		''' one wins. If none matches, a new row is created as well.
		''' </summary>
		Private Sub SettingsLoad()
			__settings.Clear()
			dbo.m_settings.Load()
			__settings = dbo.m_settings.Local

			Settings = New ListCollectionView(__settings)
			Dim SettingsCurrentSet As settings
			If Me.Settings.Count = 0 Then
				create_new_settingset()
			Else
				cls_logger.v_logger.Info("Maschinename: " & Environment.MachineName.ToString)

				SettingsCurrentSet = __settings.Where(Function(p) p.computername = Environment.MachineName).FirstOrDefault
				cls_logger.v_logger.Info("Settinswhere ausgeführt")
				If SettingsCurrentSet Is Nothing Then
					cls_logger.v_logger.Info("Settingset nicht gefunden")
					create_new_settingset()
				Else
					' Moving the view first and then reading CurrentItem keeps the view's position
					' and SettingsCurrent pointing at the same row.
					Me.Settings.MoveCurrentTo(SettingsCurrentSet)
					Me.SettingsCurrent = CType(Me.Settings.CurrentItem, settings)
					cls_logger.v_logger.Info("Settingsset gefunden")
				End If
			End If
		End Sub

		''' <summary>
		''' The new row is committed to the view and saved to the database right away, so it exists
		''' before any setting is read. MoveCurrentToLast picks it up because this view has no sort.
		''' Any failure is logged and rethrown as a new exception whose message says the program
		''' will close.
		''' </summary>
		Private Sub create_new_settingset()
			Try
				Me.Settings.AddNewItem(New settings)
				Me.Settings.CommitNew()
				Me.Settings.MoveCurrentToLast()
				dbo.SaveChanges()
				Me.SettingsCurrent = CType(Me.Settings.CurrentItem, settings)
				cls_logger.v_logger.Info("Settingset erfolgreich erzeugt")
			Catch ex As Exception
				cls_logger.v_logger.Error("Es konnte kein Settingset erzeugt werden")
				cls_logger.v_logger.Error(ex.Message.ToString)
				Throw New Exception("Einstellungen konnten nicht festgelegt werden." & Environment.NewLine &
									"Das Programm wird beendet" & Environment.NewLine &
									ex.Message.ToString)
			End Try
		End Sub

		''' <summary>
		''' Only removals are handled here: the position is moved, and then UpdateReportsAvailable
		''' and SetBJImportColumns are run again.
		''' </summary>
		Private Sub __settings_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __settings.CollectionChanged
			If e.Action = NotifyCollectionChangedAction.Remove Then
				If Me.Settings.MoveCurrentToNext = False Then
					Me.Settings.MoveCurrentToPrevious()
				End If
				UpdateReportsAvailable()
				SetBJImportColumns()
			End If
		End Sub

		''' <summary>
		''' Select Case True picks the path that belongs to the document type. Any other type leaves
		''' the old path empty and later writes nothing. The folder dialog starts in the old path.
		''' </summary>
		Private Sub GetDocPath(ByVal v_doctype As DocTypes)
			Dim v_oldpath As String = String.Empty
			Dim v_path As String = String.Empty
			Select Case True
				Case v_doctype = DocTypes.Doc
					v_oldpath = SettingsCurrent.doc_path
				Case v_doctype = DocTypes.Backup
					v_oldpath = SettingsCurrent.backup_path
				Case v_doctype = DocTypes.DocWatch
					v_oldpath = SettingsCurrent.doc_watcher_path
			End Select
			v_path = GetFolder(v_oldpath)
			' In VB, comparing a string with Nothing treats Nothing as "", so both a cancelled
			' dialog and an empty result leave the setting unchanged.
			If v_path <> Nothing Then
				Select Case True
					Case v_doctype = DocTypes.Doc
						SettingsCurrent.doc_path = v_path
					Case v_doctype = DocTypes.Backup
						SettingsCurrent.backup_path = v_path
					Case v_doctype = DocTypes.DocWatch
						SettingsCurrent.doc_watcher_path = v_path
				End Select
			End If
		End Sub

		''' <summary>
		''' The old path is used as the starting folder only when it exists. OK returns the chosen
		''' folder; any other result returns Nothing.
		''' </summary>
		Private Function GetFolder(ByVal v_oldpath As String) As String
			Dim dialog As Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog
			dialog = New Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog()
			dialog.IsFolderPicker = True
			If Directory.Exists(v_oldpath) Then
				dialog.DefaultDirectory = v_oldpath
			End If
			If dialog.ShowDialog() = Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult.Ok Then
				Return dialog.FileName
			Else
				Return Nothing
			End If
		End Function
#End Region

#Region "Receiver"
		''' <summary>
		''' The field is named __reveicer; the handler below is tied to it by Handles, so a rename
		''' must change both.
		''' </summary>
		Private WithEvents __reveicer As ObservableCollection(Of receiver_v01) = New ObservableCollection(Of receiver_v01)
		Public Property Receivers() As ListCollectionView
			Get
				Return _Receivers
			End Get
			Set(ByVal value As ListCollectionView)
				_Receivers = value
			End Set
		End Property

		Public Property Receivers_Aktiv() As ListCollectionView
			Get
				Return _Receivers_Aktiv
			End Get
			Set(ByVal value As ListCollectionView)
				_Receivers_Aktiv = value
			End Set
		End Property

		''' <summary>
		''' The sort list is cleared before the ascending bezeichnung sort is added, so the active
		''' view has exactly one sort description.
		''' </summary>
		Private Sub ReceiverLoad()
			__reveicer.Clear()
			dbo.m_receiver_v01.Load()
			__reveicer = dbo.m_receiver_v01.Local

			Receivers = New ListCollectionView(__reveicer)
			Receivers_Aktiv = New ListCollectionView(__reveicer)
			Receivers_Aktiv.Filter = New Predicate(Of Object)(AddressOf Filters.ObjAktiv)
			Receivers_Aktiv.SortDescriptions.Clear()
			Receivers_Aktiv.SortDescriptions.Add(New ComponentModel.SortDescription("bezeichnung", ComponentModel.ListSortDirection.Ascending))
		End Sub

		''' <summary>
		''' Same pattern as the person handler: reposition both views, then, outside an add or edit
		''' transaction, reset the filter and replace the sort.
		''' </summary>
		Private Sub __reveicer_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles __reveicer.CollectionChanged
			If (Me.Receivers IsNot Nothing) Then
				If Not (Me.Receivers.MoveCurrentToNext()) Then
					Me.Receivers.MoveCurrentToPrevious()
				End If
			End If
			If (Me.Receivers_Aktiv IsNot Nothing) Then
				If Not (Me.Receivers_Aktiv.MoveCurrentToNext()) Then
					Me.Receivers_Aktiv.MoveCurrentToPrevious()
				End If
				If Not (Me.Receivers_Aktiv.IsAddingNew Or Me.Receivers_Aktiv.IsEditingItem) Then
					Me.Receivers_Aktiv.Filter = AddressOf Filters.ObjAktiv
					Me.Receivers_Aktiv.SortDescriptions.Clear()
					Me.Receivers_Aktiv.SortDescriptions.Add(New ComponentModel.SortDescription("bezeichnung", ComponentModel.ListSortDirection.Ascending))
				End If
			End If
		End Sub

#End Region

#Region "Theme mod_theme"
		Public Property AccentColors() As List(Of AccentColorMenuData)
			Get
				Return Me.m_AccentColors
			End Get
			Set(ByVal value As List(Of AccentColorMenuData))
				Me.m_AccentColors = value
			End Set
		End Property

		Public Property AppThemes() As List(Of AppThemeMenuData)
			Get
				Return Me.m_AppThemes
			End Get
			Set(ByVal value As List(Of AppThemeMenuData))
				Me.m_AppThemes = value
			End Set
		End Property


		Public Property imageset_current() As ResourceDictionary
			Get
				Return v_imageset_current
			End Get
			Set(ByVal value As ResourceDictionary)
				v_imageset_current = value
			End Set
		End Property

		''' <summary>
		''' Lädt und die Themes und affiniert die Menüsteurung 
		''' </summary>
		Private Sub ThemesLoad()
			' Menu entries are built from MahApps resources. TryCast yields Nothing when a
			' resource is missing or is not a Brush, so a menu entry can have no brush.
			AccentColors = ThemeManager.Accents.Select(Function(a) New AccentColorMenuData() With {.Name = a.Name, .ColorBrush = TryCast(a.Resources("AccentColorBrush"), Brush)}).ToList()
			AppThemes = ThemeManager.AppThemes.Select(Function(a) New AppThemeMenuData() With {.Name = a.Name, .BorderColorBrush = TryCast(a.Resources("BlackColorBrush"), Brush), .ColorBrush = TryCast(a.Resources("WhiteColorBrush"), Brush)}).ToList()
			' Takes the first merged dictionary whose Source contains "Icons_". current_imageset
			' writes to this dictionary, so it must be found before that setter runs.
			For Each rd As ResourceDictionary In Application.Current.Resources.MergedDictionaries
				If rd.Source IsNot Nothing AndAlso rd.Source.ToString.Contains("Icons_") = True Then
					Me.imageset_current = rd
					Exit For
				End If
			Next

			' When the registry has no value, "win10" is written and used.
			Dim used_icons As String = mod_help.GetValueFromRegistryKey("used_icons")
			If used_icons = String.Empty Then
				mod_help.SetValueFromRegistryKey("used_icons", "win10")
				used_icons = "win10"
			End If

			' Going through the property setter applies the icon set and saves the key again. If
			' no image set has this key, the value is Nothing and nothing is applied.
			current_imageset = AppIcons.ImageSets.Where(Function(w) w.Key = used_icons).FirstOrDefault
		End Sub

		''' <summary>
		''' An empty argument keeps the current value from DetectAppStyle. For example, ("",
		''' "BaseDark") keeps the current accent and changes only the theme. If both arguments are
		''' empty, nothing changes and False is returned. Each change is applied to MahApps and then
		''' to Fluent.
		''' </summary>
		Public Function change_theme(ByVal v_accent As String, ByVal v_theme As String) As Boolean
			Dim v_style As Tuple(Of AppTheme, Accent) = ThemeManager.DetectAppStyle(Application.Current)
			If v_accent = "" And v_theme = "" Then
				Return False
			ElseIf v_accent = "" Then
				ThemeManager.ChangeAppStyle(Application.Current, ThemeManager.GetAccent(v_style.Item2.Name), ThemeManager.GetAppTheme(v_theme))
				Fluent.ThemeManager.ChangeAppStyle(Application.Current, Fluent.ThemeManager.GetAccent(v_style.Item2.Name), Fluent.ThemeManager.GetAppTheme(v_theme))
			ElseIf v_theme = "" Then
				ThemeManager.ChangeAppStyle(Application.Current, ThemeManager.GetAccent(v_accent), ThemeManager.GetAppTheme(v_style.Item1.Name))
				Fluent.ThemeManager.ChangeAppStyle(Application.Current, Fluent.ThemeManager.GetAccent(v_accent), Fluent.ThemeManager.GetAppTheme(v_style.Item1.Name))
			Else
				ThemeManager.ChangeAppStyle(Application.Current, ThemeManager.GetAccent(v_accent), ThemeManager.GetAppTheme(v_theme))
				Fluent.ThemeManager.ChangeAppStyle(Application.Current, Fluent.ThemeManager.GetAccent(v_accent), Fluent.ThemeManager.GetAppTheme(v_theme))
			End If
			Return True
		End Function

		Public ReadOnly Property current_style() As Tuple(Of AppTheme, Accent)
			Get
				Return ThemeManager.DetectAppStyle(Application.Current)
			End Get
		End Property

		Public Property current_theme_color() As AppThemeMenuData
			Get
				Dim v_style As Tuple(Of AppTheme, Accent) = ThemeManager.DetectAppStyle(Application.Current)
				' Finds the menu entry whose name matches the detected theme, so AppThemes must
				' already be filled by ThemesLoad.
				Dim result = AppThemes.Where(Function(a) a.Name = v_style.Item1.Name).First
				If result Is Nothing Then
					Return Nothing
				Else
					Return result
				End If
			End Get
			Set(ByVal Value As AppThemeMenuData)
				'Save Theme to registry
				mod_help.SetValueFromRegistryKey("metro_theme", Value.Name)
				' The name is saved under "metro_theme" before both theme managers switch to it.
				v_current_theme_color = Value
				ThemeManager.ChangeAppTheme(Application.Current, Value.Name)
				Fluent.ThemeManager.ChangeAppTheme(Application.Current, Value.Name)
			End Set
		End Property

		Public Property current_accent_color() As AccentColorMenuData
			Get
				Dim v_accent As Tuple(Of AppTheme, Accent) = ThemeManager.DetectAppStyle(Application.Current)
				' Matches the detected accent name against AccentColors, which ThemesLoad fills.
				Dim result = AccentColors.Where(Function(a) a.Name = v_accent.Item2.Name).First
				If result Is Nothing Then
					Return Nothing
				Else
					Return result
				End If
			End Get
			Set(ByVal Value As AccentColorMenuData)
				'Save Accent to register
				mod_help.SetValueFromRegistryKey("metro_accent", Value.Name)
				v_current_accent_color = Value
				' The style is detected before any change, so Fluent receives the theme that was
				' active before the accent switch. MahApps reads current_style again, which still
				' shows the same theme at that point.
				Dim v_style As Tuple(Of AppTheme, Accent) = ThemeManager.DetectAppStyle(Application.Current)
				ThemeManager.ChangeAppStyle(Application.Current, ThemeManager.GetAccent(Value.Name), current_style.Item1)
				Fluent.ThemeManager.ChangeAppStyle(Application.Current, Fluent.ThemeManager.GetAccent(Value.Name), Fluent.ThemeManager.GetAppTheme(v_style.Item1.Name))
			End Set
		End Property

		Public Property current_imageset() As cls_imageset
			Get
				Return v_current_imageset
			End Get
			Set(ByVal value As cls_imageset)
				v_current_imageset = value
				' Setting Nothing clears the field but leaves the dictionary source and the
				' registry as they are. Property change is raised in both cases.
				If Not value Is Nothing Then
					imageset_current.Source = value.imageset
					mod_help.SetValueFromRegistryKey("used_icons", value.Key)
				End If
				RaisePropertyChanged("current_imageset")
			End Set
		End Property
#End Region

#Region "StatusC"
		Private WithEvents __status As ObservableCollection(Of trans_status_v01) = New ObservableCollection(Of trans_status_v01)
		Public Property TransStatus() As ListCollectionView
			Get
				Return _TransStatus
			End Get
			Set(ByVal value As ListCollectionView)
				_TransStatus = value
			End Set
		End Property
		Public Property TransStatus_Aktiv() As ListCollectionView
			Get
				Return _TransStatus_Aktiv
			End Get
			Set(ByVal value As ListCollectionView)
				_TransStatus_Aktiv = value
			End Set
		End Property

		''' <summary>
		''' Builds the same two views as the other lookups, with the ObjAktiv filter on the active
		''' view and no sort.
		''' </summary>
		Private Sub StatusLoad()
			__status.Clear()
			dbo.m_trans_status_v01.Load()
			__status = dbo.m_trans_status_v01.Local

			TransStatus = New ListCollectionView(__status)
			TransStatus_Aktiv = New ListCollectionView(__status)
			TransStatus_Aktiv.Filter = New Predicate(Of Object)(AddressOf Filters.ObjAktiv)
		End Sub

#End Region

	End Class
End Namespace
