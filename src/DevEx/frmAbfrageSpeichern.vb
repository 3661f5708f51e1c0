' Shows a modal dialog that asks for a query's title and description and, if enabled, its share
' flag and a "save as new" choice. The constructor builds every control in code, places them in a
' card-style layout group captioned with Gruppe, and wires the footer buttons. The caller shows
' the dialog and, on DialogResult.OK, reads the trimmed values from the read-only properties.
' NavBarActionEventArgs is a separate immutable event payload carrying a module, a menu action and
' an optional object.
Option Strict On
Option Explicit On
Option Infer Off

Namespace DevEx

	Partial Public Class frmAbfrageSpeichern

#Region " Konstruktor "

		''' <summary>
		''' ZeigeFreigabe and ZeigeAlsNeue only hide or show the two check boxes; they do not change
		''' the values the properties return.
		''' </summary>
		Public Sub New(ByVal Ueberschrift As String, ByVal Gruppe As String, ByVal Titel As String,
					   ByVal Beschreibung As String, ByVal Freigegeben As Boolean,
					   ByVal ZeigeFreigabe As Boolean, ByVal ZeigeAlsNeue As Boolean)

			MyBase.New()
			' Both suspends are resumed only after all items and controls are added, so the layout
			' is calculated once at the end rather than after each step.
			SuspendLayout()
			_Layout.SuspendLayout()
			Dim itmTitel, itmBeschreibung, itmFreigabe, itmNeu As DevExpress.XtraLayout.LayoutControlItem

			With _txtTitel

				.Name = "txtTitel"
				.AccessibleName = "Titel"
				.AccessibleDescription = "Name der Abfrage, unter dem sie im Werkzeugbereich und in der Kopfzeile erscheint."
				.Properties.MaxLength = 255
				.Text = Titel
			End With

			With _txtBeschreibung

				.Name = "txtBeschreibung"
				.AccessibleName = "Beschreibung"
				.AccessibleDescription = "Was die Abfrage liefert; erscheint im Werkzeugbereich unter dem Titel."
				.Properties.ScrollBars = ScrollBars.Vertical
				.Text = Beschreibung
			End With

			With _chkFreigabe

				.Name = "chkFreigabe"
				.Text = "Für alle Benutzer freigeben"
				.AccessibleName = .Text
				.AccessibleDescription = "Freigegebene Abfragen sehen alle Benutzer der Datenbank im Werkzeugbereich."
				.Checked = Freigegeben
			End With

			With _chkNeu

				.Name = "chkNeu"
				.Text = "Als neue Abfrage speichern"
				.AccessibleName = .Text
				.AccessibleDescription = "Legt eine weitere Abfrage an, statt die geladene zu überschreiben."
			End With

			With _Layout

				.Name = "LayoutMain"
				.Dock = System.Windows.Forms.DockStyle.Fill
				.Root.GroupStyle = DevExpress.Utils.GroupStyle.Card
				.Root.TextVisible = True
				.Root.Text = Gruppe
				.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.False
			End With

			itmTitel = _Layout.Root.AddItem("Titel:", _txtTitel)
			itmTitel.TextLocation = DevExpress.Utils.Locations.Top
			itmBeschreibung = _Layout.Root.AddItem("Beschreibung:", _txtBeschreibung)
			With itmBeschreibung

				.TextLocation = DevExpress.Utils.Locations.Top
				' MinSize keeps the description box at least 200×100 pixels, and the 0,0 MaxSize
				' puts no upper limit on it, so it can take the extra height when the form grows.
				.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
				.MinSize = New System.Drawing.Size(200, 100)
				.MaxSize = New System.Drawing.Size(0, 0)
			End With

			itmFreigabe = _Layout.Root.AddItem("", _chkFreigabe)
			itmFreigabe.TextVisible = False
			' With Never, the check box stays hidden but keeps the Checked value set above, so
			' Freigegeben returns the value passed to the constructor unchanged.
			itmFreigabe.Visibility = If(ZeigeFreigabe, DevExpress.XtraLayout.Utils.LayoutVisibility.Always,
										DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
			itmNeu = _Layout.Root.AddItem("", _chkNeu)
			itmNeu.TextVisible = False
			' _chkNeu is never set in the constructor, so AlsNeue starts unchecked.
			itmNeu.Visibility = If(ZeigeAlsNeue, DevExpress.XtraLayout.Utils.LayoutVisibility.Always,
											   DevExpress.XtraLayout.Utils.LayoutVisibility.Never)
			With _Footer

				.Name = "FormFooter"
				.AccessibleName = "Fußleiste"
				.AccessibleDescription = "Schaltflächen zum Speichern oder Abbrechen."
				.Dock = System.Windows.Forms.DockStyle.Bottom
				.OKButtonText = "&Speichern"
				.CancelButtonText = "&Abbrechen"
				.HelpButtonVisible = False
				.ApplyButtonVisible = False
				.LabelVisible = False
				.ProgressVisible = False
			End With

			AccessibleName = Ueberschrift
			AccessibleDescription = "Fragt Titel und Beschreibung der Abfrage ab."
			Text = Ueberschrift
			ClientSize = New System.Drawing.Size(480, 330)
			IconOptions.ShowIcon = False
			MinimizeBox = False
			MaximizeBox = False
			ShowInTaskbar = False
			StartPosition = FormStartPosition.CenterParent
			Controls.Add(_Layout)
			Controls.Add(_Footer)
			_Layout.ResumeLayout(False)
			ResumeLayout(False)
			AddHandler _Footer.OKButtonClick, AddressOf Footer_OK
			AddHandler _Footer.CancelButtonClick, AddressOf Footer_Abbrechen
		End Sub

#End Region

#Region " Eigenschaften "

		''' <summary>
		''' Because the text is trimmed, a title of only spaces reads as "" and is rejected by
		''' Footer_OK.
		''' </summary>
		Public ReadOnly Property Titel As String
			Get
				Return _txtTitel.Text.Trim
			End Get
		End Property

		Public ReadOnly Property Beschreibung As String
			Get
				Return _txtBeschreibung.Text.Trim
			End Get
		End Property

		Public ReadOnly Property Freigegeben As Boolean
			Get
				Return _chkFreigabe.Checked
			End Get
		End Property
		Public ReadOnly Property AlsNeue As Boolean
			Get
				Return _chkNeu.Checked
			End Get
		End Property

#End Region

#Region " Dialog "

		''' <summary>
		''' Focusing and selecting the preset title after the form is shown lets the user replace it
		''' by simply typing.
		''' </summary>
		Protected Overrides Sub OnShown(ByVal e As System.EventArgs)

			MyBase.OnShown(e)
			_txtTitel.Focus()
			_txtTitel.SelectAll()
		End Sub

		''' <summary>
		''' With an empty title the dialog stays open and returns focus to the title box. Otherwise
		''' it closes with OK, and only then should the caller read the properties.
		''' </summary>
		Private Sub Footer_OK()

			If Titel = "" Then

				Global.NORNERIO.Standard.Controls.DevEx.clsTaskDialog.ZeigeMeldung(Me, "Kein Titel angegeben",
					"Bitte geben Sie einen Titel für die Abfrage an.", Text,
					System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning,
					System.Windows.Forms.MessageBoxDefaultButton.Button1)
				_txtTitel.Focus()
			Else
				DialogResult = System.Windows.Forms.DialogResult.OK
				Close()
			End If
		End Sub

		Private Sub Footer_Abbrechen()

			DialogResult = System.Windows.Forms.DialogResult.Cancel
			Close()
		End Sub

#End Region

	End Class

	''' <summary>
	''' All three values are set once in the constructor and are read-only; Payload is Nothing
	''' unless the caller supplies one.
	''' </summary>
	Public Class NavBarActionEventArgs
		Inherits EventArgs

		Public ReadOnly Property Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule
		Public ReadOnly Property ActionID As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants
		Public ReadOnly Property Payload As Object

		Public Sub New(ByVal Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule,
					   ByVal ActionID As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants,
					   Optional ByVal Payload As Object = Nothing)
			Me.Modul = Modul
			Me.ActionID = ActionID
			Me.Payload = Payload
		End Sub
	End Class

End Namespace
