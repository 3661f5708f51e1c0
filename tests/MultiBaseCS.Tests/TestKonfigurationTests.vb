Imports System.IO
Imports System.Reflection
Imports Xunit

Public Class TestKonfigurationTests

    <Fact>
    Public Sub Lookup_IniEntryThenEnvironmentThenDefault()
        ' the ini file beside the program overrides the environment variable, which overrides the default
        Dim sIni As String = Path.Combine(Path.GetDirectoryName(GetType(Global.MultiBaseCS.clsTestKonfiguration).Assembly.Location), "MultiBaseCS.Testlauf.ini")
        ' "XUnitIni" has "=" in its value, so only the first "=" separates key from value.
        ' "XUnitLeer" is empty and falls through to the environment. The ";" line is a comment, so
        ' "XUnitKommentar" falls to its default "".
        File.WriteAllLines(sIni, {"[Test]", "XUnitIni = C:\a=b.mbs", "XUnitLeer =", "; XUnitKommentar = x"})
        Environment.SetEnvironmentVariable("MBCS_TEST_XUNITINI", "aus der Umgebung")
        Environment.SetEnvironmentVariable("MBCS_TEST_XUNITLEER", "Umgebung")
        ' With no MBCS_TEST_SQLITE set, the SQLite path falls back to the default file in the temp
        ' folder.
        Environment.SetEnvironmentVariable("MBCS_TEST_SQLITE", Nothing)
        Try
            Assert.Equal("C:\a=b.mbs", Global.MultiBaseCS.clsTestKonfiguration.Zugangsdatum("XUnitIni"))
            Assert.Equal("Umgebung", Global.MultiBaseCS.clsTestKonfiguration.Zugangsdatum("XUnitLeer"))
            Assert.Equal("", Global.MultiBaseCS.clsTestKonfiguration.Zugangsdatum("XUnitKommentar"))
            Assert.Equal(Path.Combine(Path.GetTempPath(), "MultiBaseCS_Testdatenbank.mbs"), Global.MultiBaseCS.clsTestKonfiguration.SQLite)
        Finally
            ' The ini file is deleted so no other test reads its entries.
            File.Delete(sIni)
        End Try
    End Sub

End Class
