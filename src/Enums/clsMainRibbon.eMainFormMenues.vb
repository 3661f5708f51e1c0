' eMainFormMenues: ribbon ids of the buttons clsMainRibbon.9 creates by name.

Partial Public Class clsMainRibbon

    ' Ribbon item ids. The query-generator ids match what frmRibbon.10 checks (4261 save, 4266 Excel, 4267 SQL);
    ' the rest lie from 41001 on, where clsMainRibbon writes no literal id.
    Public Enum eMainFormMenues As Integer
        AbfrageGeneratorAbfrageAlsDateiSpeichern = 41001
        AbfrageGeneratorAbfrageAusfuehren = 41002
        AbfrageGeneratorAbfrageBearbeiten = 41003
        AbfrageGeneratorAbfrageExcelExport = 4266
        AbfrageGeneratorAbfrageSpeichern = 4261
        AbfrageGeneratorAbfrageSQLanzeigen = 4267
        AbfrageGeneratorAusDateiOeffnen = 41004
        AbfrageGeneratorNeueAbfrage = 41005
        BriefeFilterAlle = 41006
        BriefeFilterGedruckte = 41007
        BriefeFilterNichtGedruckte = 41008
        FileManagerAktualisieren = 41009
        FileManagerAutofitColumnView = 41010
        FileManagerDateiAliste = 41011
        FileManagerFilterloeschen = 41012
        FileManagerSpaltenKonfiguration = 41013
        GABearbeiteOrt = 41014
        GAFindeOrt = 41015
        GAGruppeDupilizieren = 41016
        ImporteAktualisieren = 41017
        ImporteAutoFitColumnView = 41018
        ImporteSpaltenKonfiguration = 41019
        MenueHilfeAktionsprotokollAnzeigen = 41020
        MenueHilfeDatenbankInfo = 41021
        MenueHilfeFehlendeArtMelden = 41022
        MenueHilfeFehlerprotokollAnzeigen = 41023
        MenueHilfeHilfe = 41024
        MenueHilfeInfo = 41025
        MenueHilfeSoftwareKomponenten = 41026
        RegionNeuAktualisieren = 41027
        RegionNeuEintragBearbeiten = 41028
        RegionNeuEintragLoeschen = 41029
        RegionNeuEintragSuchen = 41030
        RegionNeuNeuerEintrag = 41031
    End Enum

End Class
