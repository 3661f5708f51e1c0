' Stand-in for the maker's general library: NORNERIO.Standard.RessourcenFiles.clsRessourcen (images). No art is shipped:
' icons are blank (transparent) placeholder bitmaps of the asked size; find-spot symbols are drawn as coloured circles.
Namespace NORNERIO.Standard.RessourcenFiles

    Public Class clsRessourcen

        ''' <summary>A blank 16x16 placeholder for the icon (Nothing for None).</summary>
        Public Function GetImage(Icon As eIcons16) As Image
            If Icon = eIcons16.None Then Return Nothing
            Return Blank(16)
        End Function

        ''' <summary>A blank 32x32 placeholder for the icon (Nothing for None).</summary>
        Public Function GetImage(Icon As eIcons32) As Image
            If Icon = eIcons32.None Then Return Nothing
            Return Blank(32)
        End Function

        ''' <summary>The find-spot symbol: a filled circle in its colour (size in pixels from Groesse, 10 px for Auto).</summary>
        Public Function GetImage(Symbol As eFundpunkte, Optional Groesse As eFundpunkteSize = eFundpunkteSize.pt10) As Image
            Dim px As Integer = PixelSize(Groesse)
            Dim bmp As New Bitmap(px, px)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Using b As New SolidBrush(SymbolColor(Symbol))
                    g.FillEllipse(b, 0, 0, px - 1, px - 1)
                End Using
                g.DrawEllipse(Pens.Black, 0, 0, px - 1, px - 1)
            End Using
            Return bmp
        End Function

        ''' <summary>The greyed form of the icon (a blank placeholder as well).</summary>
        Public Function GetImageGray(Icon As eIcons16) As Image
            Return GetImage(Icon)
        End Function

        ''' <summary>Pixels of a symbol size step: 8, 10, 12, 14, 16, 18, 20, 24, 28, 32, 36, 40, 44, 50 (10 for Auto).</summary>
        Public Shared Function PixelSize(Groesse As eFundpunkteSize) As Integer
            Dim px As Integer() = {8, 10, 12, 14, 16, 18, 20, 24, 28, 32, 36, 40, 44, 50}
            Dim i As Integer = CInt(Groesse)
            If i < 0 OrElse i >= px.Length Then Return 10
            Return px(i)
        End Function

        ''' <summary>The colour of a find-spot symbol.</summary>
        Public Shared Function SymbolColor(Symbol As eFundpunkte) As Color
            Select Case Symbol
                Case eFundpunkte.kreis01 : Return Color.FromArgb(0, 70, 180)
                Case eFundpunkte.kreis02 : Return Color.FromArgb(110, 170, 240)
                Case eFundpunkte.kreis03 : Return Color.FromArgb(250, 120, 120)
                Case eFundpunkte.kreis12 : Return Color.Black
                Case eFundpunkte.kreis13 : Return Color.FromArgb(90, 90, 90)
                Case eFundpunkte.kreis14 : Return Color.FromArgb(0, 150, 0)
                Case eFundpunkte.kreis15 : Return Color.Orange
                Case eFundpunkte.kreis16 : Return Color.FromArgb(200, 0, 0)
                Case eFundpunkte.kreis17 : Return Color.FromArgb(140, 60, 180)
                Case eFundpunkte.kreis18 : Return Color.FromArgb(170, 170, 170)
                Case eFundpunkte.kreis20 : Return Color.FromArgb(0, 120, 70)
                Case eFundpunkte.FFHBewertung_A : Return Color.FromArgb(0, 150, 0)
                Case eFundpunkte.FFHBewertung_B : Return Color.Gold
                Case eFundpunkte.FFHBewertung_C : Return Color.FromArgb(200, 0, 0)
                Case eFundpunkte.FFHBewertung_erloschen : Return Color.Black
                Case eFundpunkte.FFHBewertung_keine : Return Color.FromArgb(170, 170, 170)
                Case Else : Return Color.FromArgb(0, 70, 180)
            End Select
        End Function

        Private Shared Function Blank(Size As Integer) As Image
            Return New Bitmap(Size, Size, Imaging.PixelFormat.Format32bppArgb)
        End Function

    End Class

End Namespace
