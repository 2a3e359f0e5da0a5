' Loads a profiler XML export in the background and checks each box-set parent in it against its
' children, filling three result lists in the window. LoadFile builds a fresh ProData loader and
' starts it; progress events update the menu header and progress bar, and the completion event
' publishes the loaded dictionary to g_Dict and calls ExamineCollection. ExamineCollection filters
' the profiles and passes each remaining parent to the three check methods, which read children
' from g_Dict and add rows to ucUnallowed, ucWatched and ucUnwatched. g_Dict must be assigned
' before any check runs, and confirming the settings dialog re-runs the examination on the same
' data.
Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Imports ProfilerData
Public Class MainWindow

	''' <summary>
	''' Both counters are reset at the start of each ExamineCollection run and shown in the status
	''' header. m_Filtered counts parents that passed the filter, and m_Found counts parents that
	''' got at least one reason in CheckBoxParentForErrors.
	''' </summary>
	Private m_Filtered As Integer
	Private m_Found As Integer
	''' <summary>
	''' Empty means no usable file. It is set once Load returns without throwing, and it is cleared
	''' again if the completion event reports an error. mnuSettings_Click reads it to decide whether
	''' to re-examine.
	''' </summary>
	Private m_LoadedFile As String = String.Empty
	''' <summary>
	''' The current loader. The completion handler compares its sender with this field, so a loader
	''' that a later LoadFile call has replaced cannot overwrite g_Dict.
	''' </summary>
	Private m_objData As ProData


	Private Sub LoadFile(ByVal Filename As String)
		Try
			m_objData = New ProData
			' Handlers are attached before Load is called, so no progress or completion event from
			' this loader is missed.
			AddHandler m_objData.ProgressChanged, AddressOf m_objData_ProgressChanged
			AddHandler m_objData.RunWorkerCompleted, AddressOf m_objData_RunWorkerCompleted
			mnuShowProcessing.Header = "Loading the xml file"
			pbarLoad.Value = 0
			' The three lists are cleared at once, so rows from the previous file are not shown
			' while the new one loads.
			Call ucUnallowed.Clear()
			Call ucUnwatched.Clear()
			Call ucWatched.Clear()
			m_objData.Load(Filename, "")
			m_LoadedFile = Filename
		Catch ex As Exception
			ShowError(ex)
		End Try

	End Sub

	Private Sub mnuLoad_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuLoad.Click
		Try
			Dim newDialog As New Microsoft.Win32.OpenFileDialog()
			newDialog.Filter = "Profiler exports (*.xml)|*.xml"
			newDialog.FilterIndex = 0
			newDialog.Title = "Select exported collection"

			' ShowDialog returns a nullable Boolean. Cancel or a closed dialog does not count as
			' True, so the current data stays loaded.
			If newDialog.ShowDialog() Then
				Call LoadFile(newDialog.FileName)
			End If
			newDialog = Nothing
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	Private Sub m_objData_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
		Try
			mnuShowProcessing.Header = String.Format("Processing {0}%", e.ProgressPercentage)
			pbarLoad.Value = e.ProgressPercentage
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Runs when a load ends. On an error, only the error is shown and m_LoadedFile is cleared. On
	''' success, the dictionary is published and the whole collection is examined.
	''' </summary>
	Private Sub m_objData_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
		Try
			' A load that a newer one replaced, or that failed, is not examined.
			If sender IsNot m_objData Then Exit Sub
			If e.Error IsNot Nothing Then
				ShowError(e.Error)
				m_LoadedFile = String.Empty
				Exit Sub
			End If
			' Every check method reads this shared dictionary, so it must be set before
			' ExamineCollection.
			g_Dict = m_objData.ProfilerDictionary
			pbarLoad.Value = 100
			Call ExamineCollection()
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Reflects over every public property of the profile's Features object and returns True at the
	''' first Boolean-typed one that is True. When none is True, or an exception is caught, control
	''' reaches End Function and the default False is returned.
	''' </summary>
	Private Function AnyFeatureSet(ByVal Profile As clsProfile) As Boolean
		Try
			Dim curFeatures As clsFeatures = Profile.Features
			For Each Prop As PropertyInfo In curFeatures.GetType.GetProperties
				If Prop.PropertyType.Name = "Boolean" Then
					If CBool(Prop.GetValue(curFeatures)) Then
						Return True
					End If
				End If
			Next
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Function

	''' <summary>
	''' Each enabled setting can add one or more reason texts. If any were added, the parent is
	''' counted in m_Found and added to ucUnallowed with the reasons joined by ", ", for example
	''' "Prod. Year 1999, Audio and Subtitles, Cast".
	''' </summary>
	Private Sub CheckBoxParentForErrors(ByVal Profile As clsProfile)
		Try
			Dim ReasonList As New List(Of String)
			'Mandatory
			If clsSettings.ProdYear Then
				' 9999 from CheckProductionYear means the years agree. Any other value is the
				' earliest child year, which is reported.
				Dim lngPy As Integer = CheckProductionYear(Profile)
				If lngPy < 9999 Then
					ReasonList.Add(String.Format("Prod. Year {0}", lngPy))
				End If
			End If

			If clsSettings.RunTime Then
				' A non-zero result is the summed child runtime that falls outside tolerance. It
				' is shown next to the parent's own runtime, for example "Runtime: 250 (240)".
				Dim lngRuntime As Integer = CheckRunningTime(Profile)
				If lngRuntime > 0 Then
					ReasonList.Add(String.Format("Runtime: {0} ({1})", lngRuntime, Profile.RunningTime))
				End If
			End If

			If clsSettings.Features Then
				If AnyFeatureSet(Profile) Then
					ReasonList.Add("Features")
				End If
			End If

			If clsSettings.Audio Then
				If Profile.NumberOfAudiotracks > 0 Then
					ReasonList.Add("Audio")
				End If
			End If

			If clsSettings.Subtitles Then
				If Profile.NumberOfSubtitles > 0 Then
					' When "Audio" was added just above, both merge into one entry.
					If ReasonList.Contains("Audio") Then
						ReasonList.Remove("Audio")
						ReasonList.Add("Audio and Subtitles")
					Else
						ReasonList.Add("Subtitles")
					End If
				End If
			End If

			If clsSettings.Credits Then
				If Profile.NumberOfCast > 0 Then
					ReasonList.Add("Cast")
				End If
				If Profile.NumberOfCrew > 0 Then
					ReasonList.Add("Crew")
				End If
			End If

			If clsSettings.EasterEggs Then
				If Profile.EasterEggs <> String.Empty Then
					ReasonList.Add("Easter eggs")
				End If
			End If

			If clsSettings.DiscIds Then
				If Profile.NumberOfDiscs > 0 Then
					' The disc ID comparison runs only when at least one child ID resolves in
					' g_Dict.
					If Me.RealNumberOfChildren(Profile) > 0 Then
						Dim ChildIdList As New List(Of String)
						' Keeps the part of each child ID before the first dot. A 17-character
						' part loses its first character, so "X1234567890123456.4" becomes
						' "1234567890123456".
						For Each ChildId As String In Profile.BoxSetContents
							Dim s() As String = ChildId.Split("."c)
							If s.Length > 0 Then
								Dim ss As String = s(0)
								If ss.Length = 17 Then
									ss = ss.Substring(1, ss.Length - 1)
								End If
								ChildIdList.Add(ss)
							End If
						Next

						' Each disc side that has data removes one matching entry from the list.
						' List.Remove takes only the first match, so a child ID listed twice needs
						' two matching sides.
						For Each Disc As clsDisc In Profile.Discs
							Dim SideA As String = Disc.DiscIdSideA
							Dim SideB As String = Disc.DiscIdSideB
							If HasData(SideA) Then
								If ChildIdList.Contains(SideA) Then
									ChildIdList.Remove(SideA)
								End If
							End If
							If HasData(SideB) Then
								If ChildIdList.Contains(SideB) Then
									ChildIdList.Remove(SideB)
								End If
							End If
						Next
						' Both outcomes add a reason. Parentheses mark that every child ID was
						' matched by a disc side.
						If ChildIdList.Count = 0 Then
							'discs are all valid.
							ReasonList.Add("(Discs)")
						Else
							ReasonList.Add("Discs")
						End If
					End If
				End If
			End If

			' Counts child IDs that are missing from g_Dict. One gives the fixed text "One invalid
			' or unused child ID". More than one gives the count from ToWords followed by the
			' plural text.
			If clsSettings.InvalidIDs Then
				Dim NumInvalid As Integer = 0
				If Profile.NumberOfBoxsetChildren > 0 Then
					For Each ChildId As String In Profile.BoxSetContents
						If Not g_Dict.ContainsKey(ChildId) Then
							NumInvalid += 1
						End If
					Next
				End If
				If NumInvalid = 1 Then
					ReasonList.Add(String.Format("One {0}", "invalid or unused child ID"))
				ElseIf NumInvalid > 1 Then
					ReasonList.Add(String.Format("{0} {1}s", NumInvalid.ToWords, "invalid or unused child ID"))
				End If
			End If

			' The optional checks below run only when the Optional setting is on, in addition to
			' their own flags.
			If clsSettings.Optional Then
				If clsSettings.CoO Then
					If Profile.CountryOfOrigin <> String.Empty _
					  OrElse Profile.CountryOfOrigin2 <> String.Empty _
					  OrElse Profile.CountryOfOrigin3 <> String.Empty Then
						ReasonList.Add("CoO")
					End If
				End If
				If clsSettings.Studios Then
					If Profile.Studios IsNot Nothing Then
						If Profile.Studios.Count > 0 Then
							ReasonList.Add("Studios")
						End If
					End If
				End If
				If clsSettings.Genres Then
					If Profile.Genres IsNot Nothing Then
						If Profile.Genres.Count > 0 Then
							ReasonList.Add("Genres")
						End If
					End If
				End If
				If clsSettings.Video Then
					' Any of the four format flags adds "Video". Only when none is set does a
					' non-empty aspect ratio add it instead.
					With Profile.Format
						If .FormatPanAndScan Or _
							.FormatFullFrame Or _
							.FormatLetterBox Or _
							.Format16X9 Then
							ReasonList.Add("Video")
						Else
							If .FormatAspectRatio <> String.Empty Then
								ReasonList.Add("Video")
							End If
						End If
					End With
				End If

				If clsSettings.Dimensions Then
					With Profile.Format
						If .Dim2D Or _
							.Dim3DAnaglyph Or _
							.Dim3DBluRay Then
							ReasonList.Add("Dimensions")
						End If
					End With
				End If

				If clsSettings.Color Then
					With Profile.Format
						If .ClrBlackAndWhite Or _
							 .ClrColor Or _
							 .ClrColorized Or _
							 .ClrMixed Then
							ReasonList.Add("Color")
						End If
					End With
				End If

				If clsSettings.Dynamic Then

				End If
			End If

			If ReasonList.Count > 0 Then
				m_Found += 1
				Call ucUnallowed.Add(Profile.CollectionNumber, Profile.Title, String.Join(", ", ReasonList), Profile)
			End If

		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	Private Sub CheckBoxParentForUnwatched(ByVal Profile As clsProfile)
		Dim lngNo As Integer = 0
		Try
			' Only parents that nobody has watched are examined. A child counts when it is found
			' in g_Dict and someone has watched it.
			If Profile.WatchedBy.Count = 0 Then
				For Each ChildId As String In Profile.BoxSetContents
					If g_Dict.ContainsKey(ChildId) Then
						If g_Dict(ChildId).WatchedBy.Count > 0 Then
							lngNo += 1
						End If
					End If
				Next
				' The parent is listed only when this count equals NumberOfBoxsetChildren.
				If lngNo = Profile.NumberOfBoxsetChildren Then
					Call ucUnwatched.Add(Profile.CollectionNumber, Profile.Title, "All children watched.", Profile)
				End If
			End If
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	Private Sub CheckBoxParentForWatched(ByVal Profile As clsProfile)
		Dim lngNo As Integer = 0
		Try
			' Mirror of the unwatched check. For a watched parent, found children with no watchers
			' are counted, giving for example "1 unwatched child." or "3 unwatched children."
			If Profile.WatchedBy.Count > 0 Then
				For Each ChildId As String In Profile.BoxSetContents
					If g_Dict.ContainsKey(ChildId) Then
						If g_Dict(ChildId).WatchedBy.Count = 0 Then
							lngNo += 1
						End If
					End If
				Next
				If lngNo > 0 Then
					Dim Suffix As String
					If lngNo = 1 Then Suffix = "child" Else Suffix = "children"
					Call ucWatched.Add(Profile.CollectionNumber, Profile.Title, String.Format("{0} unwatched {1}.", lngNo, Suffix), Profile)
				End If
			End If
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Finds the earliest production year among the children found in g_Dict, starting from 9999.
	''' It returns that year only when it differs from the parent's year. Example: children 1999 and
	''' 2001 with parent 2000 return 1999. With no found children, 9999 is returned.
	''' </summary>
	Private Function CheckProductionYear(ByVal Profile As clsProfile) As Integer
		Try
			Dim lngPy As Integer = 9999
			For Each ChildId As String In Profile.BoxSetContents
				If g_Dict.ContainsKey(ChildId) Then
					Dim ChildProfile As clsProfile = g_Dict(ChildId)
					If ChildProfile.ProductionYear < lngPy Then
						lngPy = ChildProfile.ProductionYear
					End If
				End If
			Next
			If Profile.ProductionYear <> lngPy Then
				Return lngPy
			Else
				Return 9999
			End If
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Function

	''' <summary>
	''' Sums the runtimes of found children, skipping any child tagged with ExclusionTag when that
	''' tag is set. It returns the sum only when it misses the parent's runtime, and otherwise
	''' returns 0.
	''' </summary>
	Private Function CheckRunningTime(ByVal Profile As clsProfile) As Integer
		Dim lngOut As Integer = 0
		Try
			Dim lngRt As Integer = 0
			For Each ChildId As String In Profile.BoxSetContents
				If g_Dict.ContainsKey(ChildId) Then
					Dim ChildProfile As clsProfile = g_Dict(ChildId)
					If clsSettings.ExclusionTag = String.Empty OrElse Not ChildProfile.Tags.Contains(clsSettings.ExclusionTag) Then
						lngRt += ChildProfile.RunningTime
					End If
				End If
			Next
			If clsSettings.RuntimePerMille = 0 Then
				If Profile.RunningTime <> lngRt Then
					lngOut = lngRt
				End If
			Else
				' The tolerance is per mille of the parent's runtime. Example: parent 120 at 50
				' per mille gives CInt(6.0) = 6, so sums from 114 to 126 pass and 127 is reported.
				Dim Tolerance As Integer = CInt(Profile.RunningTime * clsSettings.RuntimePerMille / 1000)
				If lngRt > (Profile.RunningTime + Tolerance) OrElse _
					lngRt < (Profile.RunningTime - Tolerance) Then
					lngOut = lngRt
				End If
			End If
		Catch ex As Exception
			ShowError(ex)
		End Try
		Return lngOut
	End Function

	''' <summary>
	''' Called after each successful load and after the settings dialog is confirmed. It rebuilds
	''' every list from g_Dict, for example "500 profiles loaded, 40 filtered, 12 listed."
	''' </summary>
	Private Sub ExamineCollection()
		Try
			m_Filtered = 0
			m_Found = 0
			Call ucUnallowed.Clear()
			Call ucWatched.Clear()
			Call ucUnwatched.Clear()
			For Each ProfileValue As clsProfile In g_Dict.Values
				' A parent needs more than one child, an included genre and fewer than two media
				' types. AndAlso skips the genre lookup for profiles that fail the child count.
				If ProfileValue.NumberOfBoxsetChildren > 1 AndAlso IncludeGenre(ProfileValue) AndAlso ProfileValue.NumberOfMediaTypes < 2 Then
					m_Filtered += 1
					Call CheckBoxParentForErrors(ProfileValue)
					Call CheckBoxParentForWatched(ProfileValue)
					Call CheckBoxParentForUnwatched(ProfileValue)
				End If
			Next

			' Show runs only after all profiles have been checked, so each list is filled
			' completely before it is displayed.
			Call ucUnallowed.Show()
			Call ucUnwatched.Show()
			Call ucWatched.Show()
			mnuShowProcessing.Header = String.Format("{0} profiles loaded, {1} filtered, {2} listed.", g_Dict.Count, m_Filtered, m_Found)
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	''' <summary>
	''' Counts the child IDs that resolve in g_Dict. A duplicated ID is counted each time it
	''' appears.
	''' </summary>
	Private Function RealNumberOfChildren(ByVal Profile As clsProfile) As Integer
		Dim lngOut As Integer = 0
		Try
			For Each ChildId As String In Profile.BoxSetContents
				If g_Dict.ContainsKey(ChildId) Then
					lngOut += 1
				End If
			Next
		Catch ex As Exception
			ShowError(ex)
		End Try
		Return lngOut
	End Function

	''' <summary>
	''' Collects the distinct genres of the found children in first-seen order. Unknown children and
	''' children with no genre list add nothing.
	''' </summary>
	Private Function GetChildGenres(ByVal Profile As clsProfile) As List(Of String)
		Dim ChildGenres As New List(Of String)
		Try
			For Each ChildId As String In Profile.BoxSetContents
				If g_Dict.ContainsKey(ChildId) Then
					Dim ChildProfile As clsProfile = g_Dict(ChildId)
					If ChildProfile.Genres IsNot Nothing Then
						For Each s As String In ChildProfile.Genres
							If Not ChildGenres.Contains(s) Then
								ChildGenres.Add(s)
							End If
						Next
					End If
				End If
			Next
		Catch ex As Exception
			ShowError(ex)
		End Try
		Return ChildGenres
	End Function

	''' <summary>
	''' With no child genres, the parent is included only when the include list holds exactly 28
	''' entries. Otherwise the exclude list wins: one excluded genre returns False even if another
	''' genre is included. A parent is included only when some genre is on the include list.
	''' </summary>
	Private Function IncludeGenre(ByVal Profile As clsProfile) As Boolean
		Try
			Dim LocalGenres As List(Of String) = GetChildGenres(Profile)
			If LocalGenres.Count = 0 Then
				Return (clsSettings.GenreIncludeList.Count = 28)
			End If

			For Each s As String In LocalGenres
				If clsSettings.GenreExcludeList.Contains(s) Then
					Return False
				End If
			Next
			For Each s As String In LocalGenres
				If clsSettings.GenreIncludeList.Contains(s) Then
					Return True
				End If
			Next
		Catch ex As Exception
			ShowError(ex)
		End Try
		Return False
	End Function

	''' <summary>
	''' Settings are written on every close, including changes made from the menu checkboxes.
	''' </summary>
	Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		clsSettings.Save()
	End Sub

	Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		Try
			clsSettings.Load()
			mnuPopup.IsChecked = clsSettings.ShowPopup
			' A Ping result of version 0.0 turns the HTTP setting off for this session.
			If clsJolie.Ping() = New Version(0, 0) Then
				clsSettings.UseHTTPJolie = False
			End If
			' GenerateLists runs on a settings window that is shown hidden and closed straight
			' away, so no dialog appears at start-up.
			Dim SettingsWin As New winSettings With {.Visibility = Windows.Visibility.Hidden}
			SettingsWin.Show()
			SettingsWin.GenerateLists()
			SettingsWin.Close()
			' Writes the current check state of the menu item back into the settings.
			clsSettings.ShowPopup = CBool(mnuPopup.IsChecked)
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub


	Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuAbout.Click
		Dim About As New winAbout
		About.ShowDialog()
	End Sub

	Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuExit.Click
		Me.Close()
	End Sub

	Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuHelp.Click
		Try
			' Process.Start raises a Win32Exception when the help file cannot be opened; it is
			' caught separately to show a plain message.
			Process.Start(My.Application.Info.DirectoryPath & "\BoxSetInfo.chm")
		Catch ex As System.ComponentModel.Win32Exception
			MessageBox.Show("Help file not found!", "BoxSetInfo", MessageBoxButton.OK, MessageBoxImage.Error)
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	Private Sub mnuOpenFlagFolder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuOpenFlagFolder.Click
		Call modCommon.OpenFlagFolder()
	End Sub

	Private Sub mnuPopup_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuPopup.Click
		Try
			clsSettings.ShowPopup = CBool(mnuPopup.IsChecked)
			' Unchecking hides any open popup of ucUnallowed at once. Checking only stores the
			' setting.
			If Not clsSettings.ShowPopup Then
				Call ucUnallowed.HidePopup()
			End If
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	Private Sub mnuSettings_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuSettings.Click
		Try
			Dim SettingsWin As New winSettings
			' The collection is re-examined only when the dialog returns True and a file is
			' loaded. The examination reuses g_Dict without reloading the file.
			If SettingsWin.ShowDialog Then
				If m_LoadedFile <> String.Empty Then
					Call ExamineCollection()
				End If
			End If
		Catch ex As Exception
			ShowError(ex)
		End Try
	End Sub

	Private Sub mnuTopmost_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuTopmost.Click
		Me.Topmost = CBool(mnuTopmost.IsChecked)
	End Sub

	Private Sub mnuHttpJolie_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnuHttpJolie.Click
		Dim SettingsDialog As New winJolieSettings
		Call SettingsDialog.ShowDialog()
	End Sub
End Class
