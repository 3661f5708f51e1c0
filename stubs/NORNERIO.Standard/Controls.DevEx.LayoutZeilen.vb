' Stand-in for the maker's general library: NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen (show/hide rows of a DevExpress layout).
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils

Namespace NORNERIO.Standard.Controls.DevEx

    Public NotInheritable Class clsLayoutZeilen

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Shows or hides one row. Rows are handled bottom-up: a shown row is placed above LetzteZeile and
        ''' becomes the new LetzteZeile; a hidden row leaves LetzteZeile unchanged.
        ''' </summary>
        Public Shared Sub ZeileZeigen(Item As BaseLayoutItem, Show As Boolean, ByRef LetzteZeile As BaseLayoutItem)
            If Item Is Nothing Then Exit Sub
            Item.Visibility = If(Show, LayoutVisibility.Always, LayoutVisibility.Never)
            If Not Show Then Exit Sub
            If LetzteZeile IsNot Nothing AndAlso LetzteZeile IsNot Item Then Item.Move(LetzteZeile, InsertType.Top)
            LetzteZeile = Item
        End Sub

        ''' <summary>Shows or hides one element in place.</summary>
        Public Shared Sub ElementZeigen(Item As BaseLayoutItem, Show As Boolean)
            If Item Is Nothing Then Exit Sub
            Item.Visibility = If(Show, LayoutVisibility.Always, LayoutVisibility.Never)
        End Sub

        ''' <summary>Shows or hides an element that belongs beside Neben (e.g. the size next to the colour).</summary>
        Public Shared Sub ElementZeigen(Item As BaseLayoutItem, Show As Boolean, Neben As BaseLayoutItem)
            ElementZeigen(Item, Show, Neben, InsertType.Right)
        End Sub

        ''' <summary>Shows or hides an element that belongs at the given side of Relativ.</summary>
        Public Shared Sub ElementZeigen(Item As BaseLayoutItem, Show As Boolean, Relativ As BaseLayoutItem, Position As InsertType)
            ElementZeigen(Item, Show)
            If Show AndAlso Relativ IsNot Nothing AndAlso Relativ IsNot Item Then Item.Move(Relativ, Position)
        End Sub

        ''' <summary>Sets the caption font of every layout group on the form (group headers).</summary>
        Public Shared Sub ApplyGruppenkopfAlle(Form As Control, Schrift As Font)
            If Form Is Nothing OrElse Schrift Is Nothing Then Exit Sub
            For Each c As Control In Form.Controls
                Dim lc As LayoutControl = TryCast(c, LayoutControl)
                If lc IsNot Nothing AndAlso lc.Root IsNot Nothing Then Gruppenkopf(lc.Root, Schrift)
                ApplyGruppenkopfAlle(c, Schrift)
            Next
        End Sub

        Private Shared Sub Gruppenkopf(Gruppe As LayoutControlGroup, Schrift As Font)
            Gruppe.AppearanceItemCaption.Font = Schrift
            For Each it As Object In Gruppe.Items
                Dim g As LayoutControlGroup = TryCast(it, LayoutControlGroup)
                If g IsNot Nothing Then Gruppenkopf(g, Schrift)
            Next
        End Sub

    End Class

End Namespace
