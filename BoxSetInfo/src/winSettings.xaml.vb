' Edits the program's shared settings in a dialog. On load, every checkbox, the slider and the
' exclusion text are filled from clsSettings properties. OK writes them back, rebuilds the genre
' include and exclude lists, and closes with DialogResult True; Cancel closes with False. Genre
' boxes have three states: a tick means include, an empty box means neither, and Nothing means
' exclude. Clicking a genre box updates the lists in clsSettings at once through
' SetInclusionAndExclusion, and GenerateLists later replaces those lists from the boxes in sp1 and
' sp2.
Imports System.Windows
Partial Public Class winSettings

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        ' Closes the dialog with a False result. Genre clicks made before this have already
        ' changed the lists in clsSettings through SetInclusionAndExclusion, and this handler does
        ' not restore them.
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try

            ' The field options are read with .Value, which throws InvalidOperationException if a
            ' box's state is Nothing. The Catch below then reports it, and every assignment after
            ' the failing one is skipped.
            clsSettings.Audio = chkAudio.IsChecked.Value
            clsSettings.Credits = chkCredits.IsChecked.Value
            clsSettings.DiscIds = chkDiscIds.IsChecked.Value
            clsSettings.EasterEggs = chkEasterEggs.IsChecked.Value
            clsSettings.EditOnDoubleClick = chkEdit.IsChecked.Value
            clsSettings.Features = chkFeatures.IsChecked.Value
            clsSettings.ProdYear = chkProdYear.IsChecked.Value
            clsSettings.RunTime = chkRuntime.IsChecked.Value
            clsSettings.Subtitles = chkSubtitles.IsChecked.Value
            clsSettings.InvalidIDs = chkInvalidIDs.IsChecked.Value
            clsSettings.Optional = chkOptional.IsChecked.Value
            clsSettings.Video = chkVideo.IsChecked.Value
            clsSettings.Dimensions = chkDimensions.IsChecked.Value
            clsSettings.Color = chkColor.IsChecked.Value
            clsSettings.Dynamic = chkDynamic.IsChecked.Value
            clsSettings.Genres = chkGenres.IsChecked.Value
            clsSettings.CoO = chkCoO.IsChecked.Value
            clsSettings.Studios = chkStudios.IsChecked.Value
            ' Genre settings take the nullable state as it is, so the third state, Nothing, is
            ' kept to mean exclude rather than being turned into False.
            clsSettings.Accessories = chkAccessories.IsChecked
            clsSettings.Action = chkAction.IsChecked
            clsSettings.Adult = chkAdult.IsChecked
            clsSettings.Adventure = chkAdventure.IsChecked
            clsSettings.Animation = chkAnimation.IsChecked
            clsSettings.Anime = chkAnime.IsChecked
            clsSettings.Childrens = chkChildrens.IsChecked
            clsSettings.Classic = chkClassic.IsChecked
            clsSettings.Comedy = chkComedy.IsChecked
            clsSettings.Crime = chkCrime.IsChecked
            clsSettings.Disaster = chkDisaster.IsChecked
            clsSettings.Documentary = chkDocumentary.IsChecked
            clsSettings.Drama = chkDrama.IsChecked
            clsSettings.Family = chkFamily.IsChecked
            clsSettings.Fantasy = chkFantasy.IsChecked
            clsSettings.FilmNoir = chkFilmNoir.IsChecked
            clsSettings.Horror = chkHorror.IsChecked
            clsSettings.MartialArts = chkMartialArts.IsChecked
            clsSettings.Music = chkMusic.IsChecked
            clsSettings.Musical = chkMusical.IsChecked
            clsSettings.Romance = chkRomance.IsChecked
            clsSettings.ScienceFiction = chkScienceFiction.IsChecked
            clsSettings.SpecialInterest = chkSpecialInterest.IsChecked
            clsSettings.Sports = chkSports.IsChecked
            clsSettings.SuspenseThriller = chkSuspenseThriller.IsChecked
            clsSettings.Television = chkTelevision.IsChecked
            clsSettings.War = chkWar.IsChecked
            clsSettings.Western = chkWestern.IsChecked
            ' The slider holds tenths of a percent. CInt rounds to the nearest integer with halves
            ' going to even, so 12.5 is stored as 12 and 13.5 as 14.
            clsSettings.RuntimePerMille = CInt(sldPercent.Value)
            clsSettings.ExclusionTag = txtExclusion.Text
            ' Runs after all genre properties are saved. It replaces whatever
            ' SetInclusionAndExclusion built up during the session with a fresh build from the
            ' boxes.
            GenerateLists()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        ' This is outside the Try, so the dialog closes with True even when a step above failed
        ' and the error was shown.
        DialogResult = True
    End Sub


    Private Sub chkOptional_Checked(sender As Object, e As RoutedEventArgs) Handles chkOptional.Checked
        ' Fires only when the box turns true, including when the Loaded handler sets it from code.
        ' Turning it off is handled by the Click handler below and by the explicit assignment in
        ' Loaded.
        spOptional.IsEnabled = True
    End Sub


    Private Sub chkOptional_Click(sender As Object, e As RoutedEventArgs) Handles chkOptional.Click
        ' Click comes from the user, so this covers both ticking and unticking; IsChecked already
        ' holds the new state when it is read here.
        spOptional.IsEnabled = chkOptional.IsChecked.Value
    End Sub


    Private Sub cmnuCheckAll_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCheckAll.Click
        Try
            ' Setting IsChecked from code raises no Click, so checkbox_Click and
            ' SetInclusionAndExclusion do not run here. The genre lists only catch up when
            ' GenerateLists runs on OK. chkInvalidIDs is part of this group.
            chkAccessories.IsChecked = True
            chkAction.IsChecked = True
            chkAdult.IsChecked = True
            chkAdventure.IsChecked = True
            chkAnimation.IsChecked = True
            chkAnime.IsChecked = True
            chkChildrens.IsChecked = True
            chkClassic.IsChecked = True
            chkComedy.IsChecked = True
            chkCrime.IsChecked = True
            chkDisaster.IsChecked = True
            chkDocumentary.IsChecked = True
            chkDrama.IsChecked = True
            chkFamily.IsChecked = True
            chkFantasy.IsChecked = True
            chkFilmNoir.IsChecked = True
            chkHorror.IsChecked = True
            chkInvalidIDs.IsChecked = True
            chkMartialArts.IsChecked = True
            chkMusic.IsChecked = True
            chkMusical.IsChecked = True
            chkRomance.IsChecked = True
            chkScienceFiction.IsChecked = True
            chkSpecialInterest.IsChecked = True
            chkSports.IsChecked = True
            chkSuspenseThriller.IsChecked = True
            chkTelevision.IsChecked = True
            chkWar.IsChecked = True
            chkWestern.IsChecked = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cmnuCheckNone_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCheckNone.Click
        Try
            ' Every box is set to False, the neither state, and never to Nothing, so this menu can
            ' clear inclusions but cannot create exclusions.
            chkAccessories.IsChecked = False
            chkAction.IsChecked = False
            chkAdult.IsChecked = False
            chkAdventure.IsChecked = False
            chkAnimation.IsChecked = False
            chkAnime.IsChecked = False
            chkChildrens.IsChecked = False
            chkClassic.IsChecked = False
            chkComedy.IsChecked = False
            chkCrime.IsChecked = False
            chkDisaster.IsChecked = False
            chkDocumentary.IsChecked = False
            chkDrama.IsChecked = False
            chkFamily.IsChecked = False
            chkFantasy.IsChecked = False
            chkFilmNoir.IsChecked = False
            chkHorror.IsChecked = False
            chkInvalidIDs.IsChecked = False
            chkMartialArts.IsChecked = False
            chkMusic.IsChecked = False
            chkMusical.IsChecked = False
            chkRomance.IsChecked = False
            chkScienceFiction.IsChecked = False
            chkSpecialInterest.IsChecked = False
            chkSports.IsChecked = False
            chkSuspenseThriller.IsChecked = False
            chkTelevision.IsChecked = False
            chkWar.IsChecked = False
            chkWestern.IsChecked = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            chkAudio.IsChecked = clsSettings.Audio
            chkCredits.IsChecked = clsSettings.Credits
            chkDiscIds.IsChecked = clsSettings.DiscIds
            chkEasterEggs.IsChecked = clsSettings.EasterEggs
            chkEdit.IsChecked = clsSettings.EditOnDoubleClick
            chkFeatures.IsChecked = clsSettings.Features
            chkProdYear.IsChecked = clsSettings.ProdYear
            chkRuntime.IsChecked = clsSettings.RunTime
            chkSubtitles.IsChecked = clsSettings.Subtitles
            chkInvalidIDs.IsChecked = clsSettings.InvalidIDs
            ' chkOptional is filled before spOptional is enabled from it below, so the panel
            ' matches the stored option.
            chkOptional.IsChecked = clsSettings.Optional
            chkVideo.IsChecked = clsSettings.Video
            chkDimensions.IsChecked = clsSettings.Dimensions
            chkColor.IsChecked = clsSettings.Color
            chkDynamic.IsChecked = clsSettings.Dynamic
            chkGenres.IsChecked = clsSettings.Genres
            chkCoO.IsChecked = clsSettings.CoO
            chkStudios.IsChecked = clsSettings.Studios
            ' Needed because the Checked handler can only enable the panel. When the stored option
            ' is False no Checked event fires, and this line sets the panel to match.
            spOptional.IsEnabled = chkOptional.IsChecked.Value
            ' Genre states, including Nothing for excluded, are copied straight into the boxes.
            ' Assigning them raises no Click, so the lists in clsSettings are not touched while
            ' loading.
            chkAccessories.IsChecked = clsSettings.Accessories
            chkAction.IsChecked = clsSettings.Action
            chkAdult.IsChecked = clsSettings.Adult
            chkAdventure.IsChecked = clsSettings.Adventure
            chkAnimation.IsChecked = clsSettings.Animation
            chkAnime.IsChecked = clsSettings.Anime
            chkChildrens.IsChecked = clsSettings.Childrens
            chkClassic.IsChecked = clsSettings.Classic
            chkComedy.IsChecked = clsSettings.Comedy
            chkCrime.IsChecked = clsSettings.Crime
            chkDisaster.IsChecked = clsSettings.Disaster
            chkDocumentary.IsChecked = clsSettings.Documentary
            chkDrama.IsChecked = clsSettings.Drama
            chkFamily.IsChecked = clsSettings.Family
            chkFantasy.IsChecked = clsSettings.Fantasy
            chkFilmNoir.IsChecked = clsSettings.FilmNoir
            chkHorror.IsChecked = clsSettings.Horror
            chkMartialArts.IsChecked = clsSettings.MartialArts
            chkMusic.IsChecked = clsSettings.Music
            chkMusical.IsChecked = clsSettings.Musical
            chkRomance.IsChecked = clsSettings.Romance
            chkScienceFiction.IsChecked = clsSettings.ScienceFiction
            chkSpecialInterest.IsChecked = clsSettings.SpecialInterest
            chkSports.IsChecked = clsSettings.Sports
            chkSuspenseThriller.IsChecked = clsSettings.SuspenseThriller
            chkTelevision.IsChecked = clsSettings.Television
            chkWar.IsChecked = clsSettings.War
            chkWestern.IsChecked = clsSettings.Western
            ' Setting a value that differs from the current one raises ValueChanged, which
            ' refreshes txbPercent.
            sldPercent.Value = clsSettings.RuntimePerMille
            txtExclusion.Text = clsSettings.ExclusionTag
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' One handler serves chkInvalidIDs and every genre box. The clicked box arrives as sender and
    ''' is cast to CheckBox.
    ''' </summary>
    Private Sub checkbox_Click(sender As Object, e As RoutedEventArgs) Handles chkInvalidIDs.Click,
            chkAccessories.Click, chkAction.Click, chkAdult.Click, chkAdventure.Click, chkAnimation.Click,
            chkAnime.Click, chkChildrens.Click, chkClassic.Click, chkComedy.Click, chkCrime.Click,
            chkDisaster.Click, chkDocumentary.Click, chkDrama.Click, chkFamily.Click, chkFantasy.Click,
            chkFilmNoir.Click, chkHorror.Click, chkMartialArts.Click, chkMusic.Click, chkMusical.Click,
            chkRomance.Click, chkScienceFiction.Click, chkSpecialInterest.Click, chkSports.Click,
            chkSuspenseThriller.Click, chkTelevision.Click, chkWar.Click, chkWestern.Click
        Try
            SetInclusionAndExclusion(CType(sender, Controls.CheckBox))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub sldPercent_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldPercent.ValueChanged
        ' Shows the per-mille value as a percent with one decimal; for example, a slider value of
        ' 25 becomes 2.5.
        txbPercent.Text = Format(sldPercent.Value / 10, "0.0")
    End Sub


    ''' <summary>
    ''' Applies one box's state to the lists incrementally, and the Contains guards keep each
    ''' caption at most once per list. Moving to include does not remove the caption from the
    ''' exclude list, and moving to exclude does not remove it from the include list. Only the False
    ''' state removes it from both.
    ''' </summary>
    Private Sub SetInclusionAndExclusion(cb As Controls.CheckBox)
        Try
            ' The caption is the key used in both lists, and the box's Content is converted to
            ' String here.
            Dim s As String = cb.Content
            If cb.IsChecked Is Nothing Then
                'Exclude
                If Not clsSettings.GenreExcludeList.Contains(s) Then clsSettings.GenreExcludeList.Add(s)
            Else
                ' Reached only when IsChecked is not Nothing, so this tests its Boolean value.
                If cb.IsChecked Then
                    'Include
                    If Not clsSettings.GenreIncludeList.Contains(s) Then clsSettings.GenreIncludeList.Add(s)
                Else
                    'None
                    If clsSettings.GenreIncludeList.Contains(s) Then clsSettings.GenreIncludeList.Remove(s)
                    If clsSettings.GenreExcludeList.Contains(s) Then clsSettings.GenreExcludeList.Remove(s)
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both genre lists from scratch by walking the boxes in sp1 and sp2. Because the
    ''' lists are cleared first, their order and contents follow the panels rather than the click
    ''' history. Every child of both panels must be a CheckBox, since the For Each cast throws on
    ''' anything else.
    ''' </summary>
    Public Sub GenerateLists()
        clsSettings.GenreIncludeList.Clear()
        clsSettings.GenreExcludeList.Clear()
        For Each cb As Controls.CheckBox In sp1.Children
            ' Same mapping as SetInclusionAndExclusion: Nothing adds to the exclude list, True to
            ' the include list, and False to neither.
            If cb.IsChecked Is Nothing Then
                'Exclude
                clsSettings.GenreExcludeList.Add(cb.Content)
            ElseIf cb.IsChecked Then
                'Include
                clsSettings.GenreIncludeList.Add(cb.Content)
            End If
        Next
        ' The second panel of genre boxes is handled the same way, and its entries are added after
        ' those from sp1.
        For Each cb As Controls.CheckBox In sp2.Children
            If cb.IsChecked Is Nothing Then
                'Exclude
                clsSettings.GenreExcludeList.Add(cb.Content)
            ElseIf cb.IsChecked Then
                'Include
                clsSettings.GenreIncludeList.Add(cb.Content)
            End If
        Next
    End Sub

    Private Sub cmnuCheckAllFields_Click(sender As Object, e As RoutedEventArgs) Handles cmnuCheckAllFields.Click
        ' Unlike the genre loops, this one checks the type first, so labels or other children in
        ' spFields are skipped.
        For Each o As Object In spFields.Children
            If TypeOf o Is Controls.CheckBox Then
                CType(o, Controls.CheckBox).IsChecked = True
            End If
        Next
    End Sub

    Private Sub cmnuUncheckAllFields_Click(sender As Object, e As RoutedEventArgs) Handles cmnuUncheckAllFields.Click
        For Each o As Object In spFields.Children
            If TypeOf o Is Controls.CheckBox Then
                ' Sets False rather than Nothing, so no box in spFields is left in the third state
                ' that the OK handler's .Value reads would reject.
                CType(o, Controls.CheckBox).IsChecked = False
            End If
        Next
    End Sub
End Class
