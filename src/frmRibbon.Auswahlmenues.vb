' Keeps the ribbon's filter and limit menus in step with the list modules they drive. A click or
' combo change flows the same way each time: read the chosen value from the item's Tag or the
' combo value. Then update the drop button caption or checked state, and write the value into the
' module's filter or limit field. Only when that value actually changed does it reload data and
' call RefreshButtons. InitImporteCombos must run before the import combos react to edits, since
' it wires their EditValueChanged events to the two import handlers.
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.GIS.Core
Imports DevExpress.XtraGrid

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Private Declarations"

#End Region

#Region "Private Methods"
#Region "Liste"
    Private Sub Ortstyp_Clicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        If e?.Item Is Nothing Then Exit Sub
        If e.Item.Tag Is Nothing Then Exit Sub

        ' Tag is already known to be non-null here; CInt throws if it holds non-numeric text.
        Dim ID_Ortstype As Integer = CInt(e.Item.Tag)
        ' The caption is redrawn before the module check, so the ribbon shows the choice even
        ' while _OrteUndGebiete is Nothing.
        RefreshFilterCaption(_MainRibbon.OrteUndGebiete_OrtstypDropButton, "Filter Ortstyp", ID_Ortstype)

        If _OrteUndGebiete Is Nothing Then Exit Sub

        ' Re-clicking the active entry stops here, so no button refresh or log entry is produced.
        If _OrteUndGebiete.List_Filter_ID_Ortstyp = ID_Ortstype Then Exit Sub

        _OrteUndGebiete.List_Filter_ID_Ortstyp = ID_Ortstype
        _App?.AddApplicationLog(cRegistryName, "Ortstyp_Clicked", "Do: RefreshButtons", "")
        RefreshButtons()
    End Sub

    Private Sub SetGeometrietypFilter(ID_Geometrietyp As Integer)
        ' Unlike Ortstyp_Clicked, the value comes in as a parameter rather than from a clicked
        ' item; the flow afterwards is the same.
        RefreshFilterCaption(_MainRibbon?.OrteUndGebiete_GeometrietypDropButton, "Filter Geometrietyp", ID_Geometrietyp)

        If _OrteUndGebiete Is Nothing Then Exit Sub
        If _OrteUndGebiete.List_Filter_ID_Geometrietyp = ID_Geometrietyp Then Exit Sub

        _OrteUndGebiete.List_Filter_ID_Geometrietyp = ID_Geometrietyp
        _App?.AddApplicationLog(cRegistryName, "SetGeometrietypFilter", "Do: RefreshButtons", "")
        RefreshButtons()
    End Sub

    Private Sub RefreshFilterCaption(ByRef DropButton As DevExpress.XtraBars.BarSubItem, Titel As String, AktuellerWert As Integer)
        If DropButton Is Nothing Then Exit Sub

        ' Stays cKeineAuswahl when no entry matches AktuellerWert, so the caption then shows no
        ' selection.
        Dim AktuellerFilter_Text As String = cKeineAuswahl
        For Each Item As DevExpress.XtraBars.BarItemLink In DropButton.ItemLinks
            Dim BarButton As DevExpress.XtraBars.BarButtonItem = TryCast(Item.Item, DevExpress.XtraBars.BarButtonItem)
            If BarButton Is Nothing Then Continue For

            Dim ItemWert As Integer = GetFilterItemValue(BarButton)
            ' Every entry is re-evaluated, so the previously checked one is released. If several
            ' entries match, the last one's caption wins.
            Dim EstAfectat As Boolean = (ItemWert = AktuellerWert)
            BarButton.Down = EstAfectat
            If EstAfectat Then

                AktuellerFilter_Text = BarButton.Caption
            End If
        Next

        ' For example, with AktuellerWert 3 and an entry whose Tag is 3 and Caption is "Fläche",
        ' the result is "Filter Geometrietyp", a line break, then "Fläche".
        DropButton.Caption = Titel & vbNewLine & AktuellerFilter_Text
    End Sub

    Private Function GetFilterItemValue(Item As DevExpress.XtraBars.BarButtonItem) As Integer
        If Item Is Nothing Then Return -1

        ' A numeric Tag takes precedence over the Id fallback below.
        If Item.Tag IsNot Nothing AndAlso IsNumeric(Item.Tag) Then
            Return CInt(Item.Tag)
        End If

        ' Fallback for entries without a numeric Tag: the item's Id is mapped to a fixed value,
        ' for example Id 4024 gives 3. Any other Id falls through to -1.
        Select Case Item.Id
            Case 4022 : Return 0
            Case 4023 : Return 1
            Case 4024 : Return 3
            Case 4025 : Return 5
        End Select

        Return -1
    End Function

#End Region
#Region "Importe"
    Private Sub Handler_ImporttypChanged()
        If _Importe Is Nothing OrElse _MainRibbon Is Nothing Then Return
        Dim Val As Object = _Ribbon.ComboBoxValue(_MainRibbon.Importe_ImporttypCombo)
        ' An empty or non-numeric combo value is ignored, leaving the current filter untouched.
        If Val Is Nothing OrElse Not IsNumeric(Val) Then Return
        Dim ImporttypEnum As clsEnums.eImportTypes = CType(CInt(Val), clsEnums.eImportTypes)

        ' The combo can fire EditValueChanged with an unchanged value; this check avoids a
        ' needless data reload.
        If _Importe.List_Filter_ID_Importtyp = ImporttypEnum Then Return
        _Importe.List_Filter_ID_Importtyp = ImporttypEnum

        ' The data is reloaded first, so RefreshButtons sees the filtered state.
        _Importe.RefreshData(False)
        _App?.AddApplicationLog(cRegistryName, "Handler_ImporttypChanged", "Do: RefreshButtons", "")
        RefreshButtons()
    End Sub

    Private Sub Handler_ImportJahrChanged()
        If _Importe Is Nothing OrElse _MainRibbon Is Nothing Then Return
        Dim Val As Object = _Ribbon.ComboBoxValue(_MainRibbon.Importe_JahrCombo)
        ' Same guard as for the import type: only numeric values become a year filter.
        If Val Is Nothing OrElse Not IsNumeric(Val) Then Return
        Dim Jahr As Integer = CInt(Val)

        If _Importe.List_Filter_Jahr = Jahr Then Return
        _Importe.List_Filter_Jahr = Jahr

        _Importe.RefreshData(False)
        _App?.AddApplicationLog(cRegistryName, "Handler_ImportJahrChanged", "Do: RefreshButtons", "")
        RefreshButtons()
    End Sub

    ''' <summary>
    ''' Daten must contain the value column named by Wertespalte and a "Text" column; rows whose
    ''' value is DBNull are skipped, and a DBNull text becomes an empty item caption.
    ''' </summary>
    Private Sub FillImporteCombo(ByRef Combo As DevExpress.XtraBars.BarEditItem, ByRef Daten As DataTable, Wertespalte As String, SelectedValue As Integer)
        If Combo Is Nothing OrElse Daten Is Nothing Then Exit Sub

        _Ribbon.ComboBoxClear(Combo)
        For Each R As DataRow In Daten.Rows
            If IsDBNull(R(Wertespalte)) Then Continue For

            Dim ID As Integer = CInt(R(Wertespalte))
            Dim Text As String = If(IsDBNull(R("Text")), "", R("Text").ToString())
            _Ribbon.ComboBoxAddItem(Combo, ID, Text)
        Next

        ' The selection is set after filling. Assigning it before ComboBoxClear would lose it.
        _Ribbon.ComboBoxValue(Combo) = SelectedValue
    End Sub

    ''' <summary>
    ''' Each call adds another handler to each combo. Calling it twice would make every change run
    ''' the handler twice.
    ''' </summary>
    Private Sub InitImporteCombos()
        If _MainRibbon Is Nothing Then Exit Sub

        If _MainRibbon.Importe_ImporttypCombo IsNot Nothing Then
            AddHandler _MainRibbon.Importe_ImporttypCombo.EditValueChanged,
                Sub(s, e) Handler_ImporttypChanged()
        End If

        If _MainRibbon.Importe_JahrCombo IsNot Nothing Then
            AddHandler _MainRibbon.Importe_JahrCombo.EditValueChanged,
                Sub(s, e) Handler_ImportJahrChanged()
        End If

    End Sub
#End Region
#Region "Max Counts"
    Private Sub MaxListe_Clicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim MaxWert As Integer
        ' When TryGetMaxWert returns False, the caption is still redrawn from the unchanged
        ' _Max_Count_Liste and nothing is reloaded.
        If Not TryGetMaxWert(e, _Max_Count_Liste, MaxWert) Then
            RefreshMaxCaption(_MainRibbon.Liste_MaxListDropButton, _Max_Count_Liste)
            Exit Sub
        End If

        _Max_Count_Liste = MaxWert
        RefreshMaxCaption(_MainRibbon.Liste_MaxListDropButton, _Max_Count_Liste)

        If _Liste Is Nothing Then Exit Sub
        ' The Finally block resets the cursor even when RefreshList throws, so the form is not
        ' left showing the wait cursor.
        Try
            Me.UseWaitCursor = True
            Me.Cursor = Cursors.WaitCursor
            ' The limit must be set before RefreshList so the reload uses it.
            _Liste.MaxListCount = _Max_Count_Liste
            _Liste.RefreshList(True, 5, False)
        Finally
            Me.UseWaitCursor = False
            Me.Cursor = Cursors.Default
        End Try

        RefreshStatusBar("")
    End Sub

    Private Sub MaxOrte_Clicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim MaxWert As Integer
        ' Same pattern as MaxListe_Clicked, but it stores into _Max_Count_Orte and reloads via
        ' RefreshList without arguments.
        If Not TryGetMaxWert(e, _Max_Count_Orte, MaxWert) Then
            RefreshMaxCaption(_MainRibbon.OrteUndGebiete_MaxOrteDropButton, _Max_Count_Orte)
            Exit Sub
        End If

        _Max_Count_Orte = MaxWert
        RefreshMaxCaption(_MainRibbon.OrteUndGebiete_MaxOrteDropButton, _Max_Count_Orte)

        If _OrteUndGebiete Is Nothing Then Exit Sub
        Try
            Me.UseWaitCursor = True
            Me.Cursor = Cursors.WaitCursor
            _OrteUndGebiete.MaxListCount = _Max_Count_Orte
            _OrteUndGebiete.RefreshList()
        Finally
            Me.UseWaitCursor = False
            Me.Cursor = Cursors.Default
        End Try

        RefreshStatusBar("")
    End Sub

    Private Sub MaxStammdaten_Clicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim MaxWert As Integer
        If Not TryGetMaxWert(e, _Max_Count_Stammdaten, MaxWert) Then
            RefreshMaxCaption(_MainRibbon.Stammdaten_MaxListDropButton, _Max_Count_Stammdaten)
            Exit Sub
        End If

        _Max_Count_Stammdaten = MaxWert
        RefreshMaxCaption(_MainRibbon.Stammdaten_MaxListDropButton, _Max_Count_Stammdaten)

        If _Stammdaten Is Nothing Then Exit Sub
        Try
            Me.UseWaitCursor = True
            Me.Cursor = Cursors.WaitCursor

            _Stammdaten.MaxListCount = _Max_Count_Stammdaten
            ' Only this limit handler also calls RefreshButtons after the reload, since the grid
            ' contents affect the buttons.
            _Stammdaten.RefreshGrid(True, True)
        Finally
            Me.UseWaitCursor = False
            Me.Cursor = Cursors.Default
        End Try

        RefreshButtons()
        RefreshStatusBar("")
    End Sub

#End Region
#End Region

End Class
