' Manages the color chooser's recent, favorite and common color lists, each shown in a plain grid
' and in an SRE grid. The grid handlers turn a row handle back into a ValrefenColor. Hovering
' fills that list's RGB/HSL labels, cell styling paints the color column, and a click copies the
' color into the shared RGB field and refreshes the form's panels. The grid and label pair in use
' is chosen by one fixed order: ShowReflectance first, then ShowSRE or ShowTransparency, then
' ShowFavorites. Favorites are written to favoriteColorsPath and read back after an add, a delete
' of a found row or a cell edit, which rebinds the grid to the freshly loaded list.
Imports Valrefen.Utilities
Imports Valrefen.Utilities.Serialization
Imports System.IO
Imports Valrefen.Utilities.StringTools
Imports Valrefen.Utilities.FormTools
Imports Valrefen.Utilities.Tools
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils
Imports DevExpress.Data


Partial Public Class ColorChooserForm
	Inherits ValrefenForm(Of ColorChooserFormSettings)


#Region " Favorites Management "

	''' <summary>
	''' One handler serves both the plain and the SRE add button, since both grids show the same
	''' favoritesList.
	''' </summary>
	Private Sub btnAddFavorite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddFavorite.Click, btnAddFavoriteSRE.Click
		' Contains and Remove match by ValrefenColor's Equals, so adding a color already present
		' moves it to the end of the list instead of adding a second copy.
		If favoritesList IsNot Nothing AndAlso favoritesList.Contains(myColorWheel.currentColor) Then favoritesList.Remove(myColorWheel.currentColor)
		' The list is Nothing when no favorites file existed or the favorites tab is hidden, so it
		' is created on first add. With the tab hidden, SaveFavoriteColors writes nothing and the
		' new list lives only in memory.
		If favoritesList Is Nothing Then favoritesList = New List(Of ValrefenColor)()
		favoritesList.Add(myColorWheel.currentColor)
		' Saving also reloads, so favoritesList is replaced by the list read back from disk and
		' the grid is rebound to it in the new order.
		SaveFavoriteColors()
	End Sub

	''' <summary>
	''' Deletes the favorite last clicked in the plain grid; selectedFavoritesRow is set only by
	''' FavoritesView_RowClick, and -1 means no row has been clicked.
	''' </summary>
	Private Sub btnDeleteFavorite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteFavorite.Click
		If selectedFavoritesRow <> -1 Then
			' TryCast yields Nothing for a handle that is not a color row, and then nothing is
			' removed or saved.
			Dim color As ValrefenColor = TryCast(FavoritesView.GetRow(selectedFavoritesRow), ValrefenColor)
			If color IsNot Nothing Then
				favoritesList.Remove(color)
				SaveFavoriteColors()
			End If
		End If
		' Clicking the row to select it already replaced RGB with that favorite. Whether or not a
		' color was removed, RGB is reset to the wheel's lastColor and every panel, including SRE,
		' is refreshed from it.
		RGB = myColorWheel.lastColor
		UpdateRGB(RGB)
		UpdateHSL(RGB)
		UpdateReflectance(RGB)
		UpdateTransmittance(RGB)
		UpdateSRE(RGB)
		Invalidate()
	End Sub
	''' <summary>
	''' SRE twin of the delete handler; it removes from the same favoritesList, so the entry
	''' disappears from both grids once the list is reloaded.
	''' </summary>
	Private Sub btnDeleteFavoriteSRE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDeleteFavoriteSRE.Click
		If selectedFavoritesSRERow <> -1 Then
			Dim color As ValrefenColor = TryCast(FavoritesViewSRE.GetRow(selectedFavoritesSRERow), ValrefenColor)
			If color IsNot Nothing Then
				favoritesList.Remove(color)
				SaveFavoriteColors()
			End If
		End If
		RGB = myColorWheel.lastColor
		UpdateRGB(RGB)
		UpdateHSL(RGB)
		UpdateReflectance(RGB)
		UpdateTransmittance(RGB)
		UpdateSRE(RGB)
		Invalidate()
	End Sub

	''' <summary>
	''' Label text follows the cursor. The row under the mouse wins. Off a row, the labels show the
	''' last clicked row, and they are cleared when no row was clicked or that handle holds no
	''' color.
	''' </summary>
	Private Sub RecentView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RecentView.MouseMove
		Dim hoverColor As ValrefenColor = DirectCast(RecentView.GetRow(RecentView.CalcHitInfo(e.Location).RowHandle), ValrefenColor)
		If hoverColor IsNot Nothing Then
			SetRecentLabels(hoverColor)
		Else
			If selectedRecentRow <> -1 Then
				Dim selectedColor As ValrefenColor = DirectCast(RecentView.GetRow(selectedRecentRow), ValrefenColor)
				If selectedColor IsNot Nothing Then
					SetRecentLabels(selectedColor)
				Else
					SetRecentLabels(Nothing)
				End If
			Else
				SetRecentLabels(Nothing)
			End If

		End If
	End Sub

	''' <summary>
	''' Same hover rule for the SRE recent grid, falling back to selectedRecentSRERow, which only
	''' RecentViewSRE_RowClick sets.
	''' </summary>
	Private Sub RecentViewSRE_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RecentViewSRE.MouseMove
		Dim hoverColor As ValrefenColor = DirectCast(RecentViewSRE.GetRow(RecentViewSRE.CalcHitInfo(e.Location).RowHandle), ValrefenColor)
		If hoverColor IsNot Nothing Then
			SetRecentLabels(hoverColor)
		Else
			If selectedRecentSRERow <> -1 Then
				Dim selectedColor As ValrefenColor = DirectCast(RecentViewSRE.GetRow(selectedRecentSRERow), ValrefenColor)
				If selectedColor IsNot Nothing Then
					SetRecentLabels(selectedColor)
				Else
					SetRecentLabels(Nothing)
				End If
			Else
				SetRecentLabels(Nothing)
			End If

		End If
	End Sub

	''' <summary>
	''' Same hover rule for the plain favorites grid, using selectedFavoritesRow as the fallback.
	''' </summary>
	Private Sub FavoritesView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FavoritesView.MouseMove
		Dim hoverColor As ValrefenColor = DirectCast(FavoritesView.GetRow(FavoritesView.CalcHitInfo(e.Location).RowHandle), ValrefenColor)
		If hoverColor IsNot Nothing Then
			SetFavoritesLabels(hoverColor)
		Else
			If selectedFavoritesRow <> -1 Then
				Dim selectedColor As ValrefenColor = DirectCast(FavoritesView.GetRow(selectedFavoritesRow), ValrefenColor)
				If selectedColor IsNot Nothing Then
					SetFavoritesLabels(selectedColor)
				Else
					SetFavoritesLabels(Nothing)
				End If
			Else
				SetFavoritesLabels(Nothing)
			End If

		End If
	End Sub

	''' <summary>
	''' Same hover rule for the SRE favorites grid, using selectedFavoritesSRERow as the fallback.
	''' </summary>
	Private Sub FavoritesViewSRE_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FavoritesViewSRE.MouseMove
		Dim hoverColor As ValrefenColor = DirectCast(FavoritesViewSRE.GetRow(FavoritesViewSRE.CalcHitInfo(e.Location).RowHandle), ValrefenColor)
		If hoverColor IsNot Nothing Then
			SetFavoritesLabels(hoverColor)
		Else
			If selectedFavoritesSRERow <> -1 Then
				Dim selectedColor As ValrefenColor = DirectCast(FavoritesViewSRE.GetRow(selectedFavoritesSRERow), ValrefenColor)
				If selectedColor IsNot Nothing Then
					SetFavoritesLabels(selectedColor)
				Else
					SetFavoritesLabels(Nothing)
				End If
			Else
				SetFavoritesLabels(Nothing)
			End If

		End If
	End Sub

	''' <summary>
	''' Same hover rule for the plain common grid, using selectedCommonRow as the fallback.
	''' </summary>
	Private Sub CommonView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CommonView.MouseMove
		Dim hoverColor As ValrefenColor = DirectCast(CommonView.GetRow(CommonView.CalcHitInfo(e.Location).RowHandle), ValrefenColor)
		If hoverColor IsNot Nothing Then
			SetCommonLabels(hoverColor)
		Else
			If selectedCommonRow <> -1 Then
				Dim selectedColor As ValrefenColor = DirectCast(CommonView.GetRow(selectedCommonRow), ValrefenColor)
				If selectedColor IsNot Nothing Then
					SetCommonLabels(selectedColor)
				Else
					SetCommonLabels(Nothing)
				End If
			Else
				SetCommonLabels(Nothing)
			End If
		End If
	End Sub

	''' <summary>
	''' Same hover rule for the SRE common grid, using selectedCommonSRERow as the fallback.
	''' </summary>
	Private Sub CommonViewSRE_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CommonViewSRE.MouseMove
		Dim hoverColor As ValrefenColor = DirectCast(CommonViewSRE.GetRow(CommonViewSRE.CalcHitInfo(e.Location).RowHandle), ValrefenColor)
		If hoverColor IsNot Nothing Then
			SetCommonLabels(hoverColor)
		Else
			If selectedCommonSRERow <> -1 Then
				Dim selectedColor As ValrefenColor = DirectCast(CommonViewSRE.GetRow(selectedCommonSRERow), ValrefenColor)
				If selectedColor IsNot Nothing Then
					SetCommonLabels(selectedColor)
				Else
					SetCommonLabels(Nothing)
				End If
			Else
				SetCommonLabels(Nothing)
			End If
		End If
	End Sub

	''' <summary>
	''' Nothing clears the labels; a color writes its byte values, e.g. "RGB: 255, 128, 0". Only one
	''' label pair is touched. With ShowReflectance and ShowSRE both set, the plain pair wins, and
	''' with none of the three flags set, no label changes.
	''' </summary>
	Private Sub SetRecentLabels(ByVal selectedColor As ValrefenColor)
		If selectedColor Is Nothing Then
			If ShowReflectance Then
				lblRecentRGB.Text = ""
				lblRecentHSL.Text = ""
			ElseIf ShowSRE OrElse ShowTransparency Then
				lblRecentSRERGB.Text = ""
				lblRecentSREHSL.Text = ""
			ElseIf ShowFavorites Then
				lblRecentRGB.Text = ""
				lblRecentHSL.Text = ""
			End If
		Else
			If ShowReflectance Then
				lblRecentRGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblRecentHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			ElseIf ShowSRE OrElse ShowTransparency Then
				lblRecentSRERGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblRecentSREHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			ElseIf ShowFavorites Then
				lblRecentRGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblRecentHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			End If
		End If
	End Sub

	''' <summary>
	''' Favorites counterpart of SetRecentLabels, with the same flag precedence and the same
	''' clearing on Nothing.
	''' </summary>
	Private Sub SetFavoritesLabels(ByVal selectedColor As ValrefenColor)
		If selectedColor Is Nothing Then
			If ShowReflectance Then
				lblFavoritesRGB.Text = ""
				lblFavoritesHSL.Text = ""
			ElseIf ShowSRE OrElse ShowTransparency Then
				lblFavoritesSRERGB.Text = ""
				lblFavoritesSREHSL.Text = ""
			ElseIf ShowFavorites Then
				lblFavoritesRGB.Text = ""
				lblFavoritesHSL.Text = ""
			End If
		Else
			If ShowReflectance Then
				lblFavoritesRGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblFavoritesHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			ElseIf ShowSRE OrElse ShowTransparency Then
				lblFavoritesSRERGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblFavoritesSREHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			ElseIf ShowFavorites Then
				lblFavoritesRGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblFavoritesHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			End If
		End If
	End Sub

	''' <summary>
	''' Common-list counterpart of SetRecentLabels, with the same flag precedence and the same
	''' clearing on Nothing.
	''' </summary>
	Private Sub SetCommonLabels(ByVal selectedColor As ValrefenColor)
		If selectedColor Is Nothing Then
			If ShowReflectance Then
				lblCommonRGB.Text = ""
				lblCommonHSL.Text = ""
			ElseIf ShowSRE OrElse ShowTransparency Then
				lblCommonSRERGB.Text = ""
				lblCommonSREHSL.Text = ""
			ElseIf ShowFavorites Then
				lblCommonRGB.Text = ""
				lblCommonHSL.Text = ""
			End If
		Else
			If ShowReflectance Then
				lblCommonRGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblCommonHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			ElseIf ShowSRE OrElse ShowTransparency Then
				lblCommonSRERGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblCommonSREHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			ElseIf ShowFavorites Then
				lblCommonRGB.Text = String.Format("RGB: {0}, {1}, {2}", selectedColor.RedByte, selectedColor.GreenByte, selectedColor.BlueByte)
				lblCommonHSL.Text = String.Format("HSL: {0}, {1}, {2}", selectedColor.HueByte, selectedColor.SaturationByte, selectedColor.LuminanceByte)
			End If
		End If
	End Sub

	Private Sub RecentView_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles RecentView.RowCellStyle
		' Only the color column gets the row's color as its background. Rows that are not an
		' ValrefenColor keep the default appearance.
		If e.Column.Equals(colRecentColor) Then
			Dim newColor As ValrefenColor = TryCast(RecentView.GetRow(e.RowHandle), ValrefenColor)
			If newColor IsNot Nothing Then
				If e.Column.Equals(colRecentColor) Then
					e.Appearance.BackColor = newColor.Color
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' SRE recent grid: paints only colRecentSREColor with the row's color.
	''' </summary>
	Private Sub RecentViewSRE_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles RecentViewSRE.RowCellStyle
		If e.Column.Equals(colRecentSREColor) Then
			Dim newColor As ValrefenColor = TryCast(RecentViewSRE.GetRow(e.RowHandle), ValrefenColor)
			If newColor IsNot Nothing Then
				If e.Column.Equals(colRecentSREColor) Then
					e.Appearance.BackColor = newColor.Color
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Plain favorites grid: paints only colFavoritesColor with the row's color.
	''' </summary>
	Private Sub FavoritesView_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles FavoritesView.RowCellStyle
		If e.Column.Equals(colFavoritesColor) Then
			Dim newColor As ValrefenColor = TryCast(FavoritesView.GetRow(e.RowHandle), ValrefenColor)
			If newColor IsNot Nothing Then
				If e.Column.Equals(colFavoritesColor) Then
					e.Appearance.BackColor = newColor.Color
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' SRE favorites grid: paints only colFavoritesSREColor with the row's color.
	''' </summary>
	Private Sub FavoritesViewSRE_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles FavoritesViewSRE.RowCellStyle
		If e.Column.Equals(colFavoritesSREColor) Then
			Dim newColor As ValrefenColor = TryCast(FavoritesViewSRE.GetRow(e.RowHandle), ValrefenColor)
			If newColor IsNot Nothing Then
				If e.Column.Equals(colFavoritesSREColor) Then
					e.Appearance.BackColor = newColor.Color
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Plain common grid: paints only colCommonColor with the row's color.
	''' </summary>
	Private Sub CommonView_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles CommonView.RowCellStyle
		If e.Column.Equals(colCommonColor) Then
			Dim newColor As ValrefenColor = TryCast(CommonView.GetRow(e.RowHandle), ValrefenColor)
			If newColor IsNot Nothing Then
				If e.Column.Equals(colCommonColor) Then
					e.Appearance.BackColor = newColor.Color
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' SRE common grid: paints only colCommonSREColor with the row's color.
	''' </summary>
	Private Sub CommonViewSRE_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles CommonViewSRE.RowCellStyle
		If e.Column.Equals(colCommonSREColor) Then
			Dim newColor As ValrefenColor = TryCast(CommonViewSRE.GetRow(e.RowHandle), ValrefenColor)
			If newColor IsNot Nothing Then
				If e.Column.Equals(colCommonSREColor) Then
					e.Appearance.BackColor = newColor.Color
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' The handle is stored even when the row holds no color, because the hover fallback reads it
	''' later.
	''' </summary>
	Private Sub RecentView_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles RecentView.RowClick
		selectedRecentRow = e.RowHandle
		Dim newColor As ValrefenColor = TryCast(RecentView.GetRow(selectedRecentRow), ValrefenColor)
		If newColor IsNot Nothing Then
			' The change is marked as a completed mouse click before the panels are refreshed from
			' the new color.
			changeType = ColorChooserChangeMode.MouseClick
			mouseState = ColorChooserMouseState.MouseUp
			' RGB gets a new ValrefenColor built from the row's entry, not the list entry itself.
			RGB = New ValrefenColor(newColor)
			UpdateRGB(RGB)
			UpdateHSL(RGB)
			UpdateReflectance(RGB)
			UpdateTransmittance(RGB)
			' The plain-grid click refreshes reflectance, transmittance and, when shown, the
			' palette, but not the SRE panel.
			If ShowColorPalette Then UpdateColorPalette(RGB)
			Invalidate()
		End If
	End Sub
	''' <summary>
	''' The SRE-grid click refreshes only RGB, HSL and SRE, and leaves reflectance, transmittance
	''' and the palette as they were.
	''' </summary>
	Private Sub RecentViewSRE_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles RecentViewSRE.RowClick
		selectedRecentSRERow = e.RowHandle
		Dim newColor As ValrefenColor = TryCast(RecentViewSRE.GetRow(selectedRecentSRERow), ValrefenColor)
		If newColor IsNot Nothing Then
			changeType = ColorChooserChangeMode.MouseClick
			mouseState = ColorChooserMouseState.MouseUp
			RGB = New ValrefenColor(newColor)
			UpdateRGB(RGB)
			UpdateHSL(RGB)
			UpdateSRE(RGB)
			Invalidate()
		End If
	End Sub
	''' <summary>
	''' Favorites click; the stored handle is also what btnDeleteFavorite_Click removes.
	''' </summary>
	Private Sub FavoritesView_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles FavoritesView.RowClick
		selectedFavoritesRow = e.RowHandle
		Dim newColor As ValrefenColor = TryCast(FavoritesView.GetRow(selectedFavoritesRow), ValrefenColor)
		If newColor IsNot Nothing Then
			changeType = ColorChooserChangeMode.MouseClick
			mouseState = ColorChooserMouseState.MouseUp
			RGB = New ValrefenColor(newColor)
			UpdateRGB(RGB)
			UpdateHSL(RGB)
			UpdateReflectance(RGB)
			UpdateTransmittance(RGB)
			If ShowColorPalette Then UpdateColorPalette(RGB)
			Invalidate()
		End If
	End Sub
	''' <summary>
	''' SRE favorites click; the stored handle is also what btnDeleteFavoriteSRE_Click removes.
	''' </summary>
	Private Sub FavoritesViewSRE_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles FavoritesViewSRE.RowClick
		selectedFavoritesSRERow = e.RowHandle
		Dim newColor As ValrefenColor = TryCast(FavoritesViewSRE.GetRow(selectedFavoritesSRERow), ValrefenColor)
		If newColor IsNot Nothing Then
			changeType = ColorChooserChangeMode.MouseClick
			mouseState = ColorChooserMouseState.MouseUp
			RGB = New ValrefenColor(newColor)
			UpdateRGB(RGB)
			UpdateHSL(RGB)
			UpdateSRE(RGB)
			Invalidate()
		End If
	End Sub
	''' <summary>
	''' Common-list click, refreshing the same panels as the other plain-grid clicks.
	''' </summary>
	Private Sub CommonView_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles CommonView.RowClick
		selectedCommonRow = e.RowHandle
		Dim newColor As ValrefenColor = TryCast(CommonView.GetRow(selectedCommonRow), ValrefenColor)
		If newColor IsNot Nothing Then
			changeType = ColorChooserChangeMode.MouseClick
			mouseState = ColorChooserMouseState.MouseUp
			RGB = New ValrefenColor(newColor)
			UpdateRGB(RGB)
			UpdateHSL(RGB)
			UpdateReflectance(RGB)
			UpdateTransmittance(RGB)
			If ShowColorPalette Then UpdateColorPalette(RGB)
			Invalidate()
		End If
	End Sub
	''' <summary>
	''' SRE common-list click, refreshing the same panels as the other SRE-grid clicks.
	''' </summary>
	Private Sub CommonViewSRE_RowClick(ByVal sender As Object, ByVal e As RowClickEventArgs) Handles CommonViewSRE.RowClick
		selectedCommonSRERow = e.RowHandle
		Dim newColor As ValrefenColor = TryCast(CommonViewSRE.GetRow(selectedCommonSRERow), ValrefenColor)
		If newColor IsNot Nothing Then
			changeType = ColorChooserChangeMode.MouseClick
			mouseState = ColorChooserMouseState.MouseUp
			RGB = New ValrefenColor(newColor)
			UpdateRGB(RGB)
			UpdateHSL(RGB)
			UpdateSRE(RGB)
			Invalidate()
		End If
	End Sub

	''' <summary>
	''' Nothing is loaded unless ShowFavorites is set, and then each list decides from its own tab
	''' flag. The three loads share no state, so their order does not matter.
	''' </summary>
	Private Sub LoadFavorites()
		If ShowFavorites Then
			LoadRecentColors()
			LoadFavoriteColors()
			LoadCommonColors()
		End If
	End Sub
	''' <summary>
	''' A hidden tab nulls the list without touching any grid. A shown tab reads the file, or falls
	''' back to Nothing when it is missing, binds the result to the grid chosen by the flag order
	''' and clears that grid's labels.
	''' </summary>
	Private Sub LoadRecentColors()
		Dim serializer As New ValrefenDataContractSerializer(Of List(Of ValrefenColor))
		If Not ShowRecentTab Then
			recentList = Nothing
		Else
			If File.Exists(recentColorsPath) Then
				' ToList gives a new List from the loaded data, so each load replaces recentList
				' with a fresh instance.
				recentList = serializer.LoadFile(recentColorsPath, Nothing).DataObject.ToList
			Else
				recentList = Nothing
			End If
			If ShowReflectance Then
				grdRecent.DataSource = recentList
				lblRecentRGB.Text = ""
				lblRecentHSL.Text = ""
			ElseIf ShowSRE OrElse ShowTransparency Then
				grdRecentSRE.DataSource = recentList
				lblRecentSRERGB.Text = ""
				lblRecentSREHSL.Text = ""
			ElseIf ShowFavorites Then
				grdRecent.DataSource = recentList
				lblRecentRGB.Text = ""
				lblRecentHSL.Text = ""
			End If
		End If
	End Sub

	''' <summary>
	''' Same load pattern as the recent list, for favoriteColorsPath and favoritesList. It is also
	''' the reload step after every favorites save.
	''' </summary>
	Private Sub LoadFavoriteColors()
		Dim serializer As New ValrefenDataContractSerializer(Of List(Of ValrefenColor))
		If Not ShowFavoritesTab Then
			favoritesList = Nothing
			Exit Sub
		Else
			If File.Exists(favoriteColorsPath) Then
				favoritesList = serializer.LoadFile(favoriteColorsPath, Nothing).DataObject.ToList
			Else
				favoritesList = Nothing
			End If
			If ShowReflectance Then
				grdFavorites.DataSource = favoritesList
				lblFavoritesRGB.Text = ""
				lblFavoritesHSL.Text = ""
			ElseIf ShowSRE OrElse ShowTransparency Then
				grdFavoritesSRE.DataSource = favoritesList
				lblFavoritesSRERGB.Text = ""
				lblFavoritesSREHSL.Text = ""
			ElseIf ShowFavorites Then
				grdFavorites.DataSource = favoritesList
				lblFavoritesRGB.Text = ""
				lblFavoritesHSL.Text = ""
			End If
		End If
	End Sub

	''' <summary>
	''' Same load pattern for commonColorsPath and commonList; no save routine for this list appears
	''' here.
	''' </summary>
	Private Sub LoadCommonColors()
		Dim serializer As New ValrefenDataContractSerializer(Of List(Of ValrefenColor))
		If Not ShowCommonTab Then
			commonList = Nothing
		Else
			If File.Exists(commonColorsPath) Then
				commonList = serializer.LoadFile(commonColorsPath, Nothing).DataObject.ToList
			Else
				commonList = Nothing
			End If
			If ShowReflectance Then
				grdCommon.DataSource = commonList
				lblCommonRGB.Text = ""
				lblCommonHSL.Text = ""
			ElseIf ShowSRE OrElse ShowTransparency Then
				grdCommonSRE.DataSource = commonList
				lblCommonSRERGB.Text = ""
				lblCommonSREHSL.Text = ""
			ElseIf ShowFavorites Then
				grdCommon.DataSource = commonList
				lblCommonRGB.Text = ""
				lblCommonHSL.Text = ""
			End If
		End If
	End Sub

	''' <summary>
	''' Writes the whole recent list with AssemblyData.Version as its version stamp, then reloads so
	''' the grid binds to what was written. When the tab is hidden, nothing happens.
	''' </summary>
	Private Sub SaveRecentColors()
		If ShowRecentTab Then
			Dim serializer As New ValrefenDataContractSerializer(Of List(Of ValrefenColor))
			serializer.SaveFile(AssemblyData.Version, recentList, recentColorsPath, Nothing)
			LoadRecentColors()
		End If
	End Sub
	''' <summary>
	''' Favorites save; same write-then-reload sequence, gated by ShowFavoritesTab.
	''' </summary>
	Private Sub SaveFavoriteColors()
		If ShowFavoritesTab Then
			Dim serializer As New ValrefenDataContractSerializer(Of List(Of ValrefenColor))
			serializer.SaveFile(AssemblyData.Version, favoritesList, favoriteColorsPath, Nothing)
			LoadFavoriteColors()
		End If
	End Sub

	''' <summary>
	''' A cell edit changes the bound favoritesList entry, and the whole list is saved and reloaded.
	''' </summary>
	Private Sub FavoritesView_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles FavoritesView.CellValueChanged
		SaveFavoriteColors()
	End Sub
	''' <summary>
	''' Same as the plain grid: an edit in the SRE favorites grid saves the shared list.
	''' </summary>
	Private Sub FavoritesViewSRE_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles FavoritesViewSRE.CellValueChanged
		SaveFavoriteColors()
	End Sub

	''' <summary>
	''' Takes the wheel's low preset color and refreshes every panel, including SRE. Unlike row
	''' clicks, this leaves changeType, mouseState and the palette untouched.
	''' </summary>
	Private Sub pnlIancLow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlIancLow.Click
		RGB = New ValrefenColor(myColorWheel.iancLowColor)
		UpdateRGB(RGB)
		UpdateHSL(RGB)
		UpdateReflectance(RGB)
		UpdateTransmittance(RGB)
		UpdateSRE(RGB)
		Invalidate()
	End Sub
	''' <summary>
	''' Same refresh, from the wheel's low-mid preset color.
	''' </summary>
	Private Sub pnlIancLowMid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlIancLowMid.Click
		RGB = New ValrefenColor(myColorWheel.iancLowMidColor)
		UpdateRGB(RGB)
		UpdateHSL(RGB)
		UpdateReflectance(RGB)
		UpdateTransmittance(RGB)
		UpdateSRE(RGB)
		Invalidate()
	End Sub
	''' <summary>
	''' Same refresh, from the wheel's typical preset color.
	''' </summary>
	Private Sub pnlIancTypical_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlIancTypical.Click
		RGB = New ValrefenColor(myColorWheel.iancTypicalColor)
		UpdateRGB(RGB)
		UpdateHSL(RGB)
		UpdateReflectance(RGB)
		UpdateTransmittance(RGB)
		UpdateSRE(RGB)
		Invalidate()
	End Sub
	''' <summary>
	''' Same refresh, from the wheel's mid-high preset color.
	''' </summary>
	Private Sub pnlIancMidHigh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlIancMidHigh.Click
		RGB = New ValrefenColor(myColorWheel.iancMidHighColor)
		UpdateRGB(RGB)
		UpdateHSL(RGB)
		UpdateReflectance(RGB)
		UpdateTransmittance(RGB)
		UpdateSRE(RGB)
		Invalidate()
	End Sub
	''' <summary>
	''' Same refresh, from the wheel's high preset color.
	''' </summary>
	Private Sub pnlIancHigh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlIancHigh.Click
		RGB = New ValrefenColor(myColorWheel.iancHighColor)
		UpdateRGB(RGB)
		UpdateHSL(RGB)
		UpdateReflectance(RGB)
		UpdateTransmittance(RGB)
		UpdateSRE(RGB)
		Invalidate()
	End Sub

#End Region

End Class
