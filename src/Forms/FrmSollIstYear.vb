' Base form of the target/actual-per-year dialogs (frmBBaseXCode derives from it).
Namespace Global.NORNERIO.MultiBaseCS.Forms

    Public Class FrmSollIstYear
        Inherits Form
    End Class

End Namespace
