Imports Microsoft.Win32

''' <summary>OK: the registry, the add-ins and MSACCESS.EXE; and the maker's page behind the logo.</summary>
Public Class SpusteniModulu
    Inherits Pomocnik

    Private Shared ReadOnly Access As String = IO.Path.Combine(Slozka, "Office11", "MSACCESS.EXE.txt")
    Private Shared ReadOnly Objednavky As String = IO.Path.Combine(Aplikace, "objednavky.mda")
    ''' <summary>What Menu Add-Ins holds without the add-ins.</summary>
    Private Shared ReadOnly Standardni As String() = {"správce databáze", "správce doplňků", "správce filtrů", "správce licencí", "správce sestav"}

    ''' <summary>Logs in as a user does and waits for what the stand-in was started with.</summary>
    Private Function Spust(ByVal heslo As String, ByVal modul As String) As String()
        Otevri()
        Okno.cmb_uzivatel.Text = "Jan Novák"
        Okno.txt_heslo.Text = heslo
        Okno.cmb_firma.Text = "Alfa s.r.o."
        ' An empty module name clears the selection through the index, not the text.
        If modul = "" Then Okno.cmb_modul.SelectedIndex = -1 Else Okno.cmb_modul.Text = modul
        Okno.btn_start.PerformClick()
        Return Zaznam(Access)
    End Function

    Private Shared Function Zaznam(ByVal soubor As String) As String()
        ' Polls every 100 ms, up to 100 times, about ten seconds. A start that never happens costs
        ' the whole wait and gives Nothing.
        For pokus As Integer = 1 To 100
            If IO.File.Exists(soubor) Then Return IO.File.ReadAllLines(soubor)
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    Private Shared Function Podklice(ByVal cesta As String) As String()
        ' OpenSubKey gives Nothing for a missing key, so a missing path fails here with a
        ' NullReferenceException.
        Return Registry.LocalMachine.OpenSubKey(cesta).GetSubKeyNames()
    End Function

    <Test> Public Sub OkPripraviRegistrADoplnkyASpustiAccess()
        Dim argumenty() As String = Spust("jan", "ucetnictvi")
        ' The expected command line is the module's .mde path, the workgroup file in the data
        ' folder, the user and password, and a profile named after the user with the space
        ' replaced ("Jan Novák" gives "Jan_Novák"). The paths are joined with backslashes, as the
        ' launcher builds them.
        Assert.That(argumenty, [Is].EqualTo({Aplikace & "\ucetnictvi.mde", "/wrkgrp", Data & "\Vario.mdw", "/user", "Jan Novák", "/pwd", "jan", "/profile", "Jan_Novák"}))
        Assert.That(Okno.IsDisposed, [Is].True)
        Assert.That(Zpravy, [Is].Empty)
        ' Moduly is cut down to Jan Novák's two modules. When the start fails, the other test
        ' expects all three to stay.
        Assert.That(Podklice(Vario11 & "\Moduly"), [Is].EquivalentTo({"ucetnictvi", "sklad"}))
        ' The add-in is registered both in Menu Add-Ins and in its _ZALOHA copy, with the library
        ' path and the expression.
        For Each menu As String In {"\Menu Add-Ins", "\Menu Add-Ins_ZALOHA"}
            Assert.That(Hodnota(Registry.LocalMachine, Vario11 & menu & "\Objednávky", "Library"), [Is].EqualTo(Aplikace & "\objednavky.mda"))
            Assert.That(Hodnota(Registry.LocalMachine, Vario11 & menu & "\Objednávky", "Expression"), [Is].EqualTo("=Objednavky()"))
        Next
        ' The expected names are lower case, as GetSubKeyNames returns them here. The lookup of
        ' "Správce sestav" below still finds its key.
        Assert.That(Podklice(Vario11 & "\Menu Add-Ins"), [Is].EquivalentTo({"správce databáze", "správce doplňků", "správce filtrů", "správce licencí", "správce sestav", "startup (p.a.r.k.)", "objednávky"}))
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Menu Add-Ins\Správce sestav", "Expression"), [Is].EqualTo("=SpravceSestav()"))
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Vario Add-Ins\Objednávky", "Library"), [Is].EqualTo(Aplikace & "\objednavky.mda"))
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Vario Add-Ins_ZALOHA\Objednávky", "Library"), [Is].EqualTo(Aplikace & "\objednavky.mda"))
        Assert.That(IO.File.Exists(Objednavky), [Is].True)
        ' park.mda must be a byte-for-byte copy of the file in Doplnky.
        Assert.That(IO.File.ReadAllBytes(IO.Path.Combine(Aplikace, "park.mda")), [Is].EqualTo(IO.File.ReadAllBytes(IO.Path.Combine(Slozka, "Doplnky", "park.mda"))))
        ' The user's Access profile points at a per-user copy of the Vario keys, whose Moduly
        ' holds the started module.
        Assert.That(Hodnota(Registry.LocalMachine, "Software\Microsoft\Office\11.0\Access\Profiles", "Jan_Novák"), [Is].EqualTo("SOFTWARE\Altus\Vario\Jan_Novák"))
        Assert.That(Hodnota(Registry.LocalMachine, "Software\Altus\Vario\Jan_Novák\Moduly\ucetnictvi", "Aplikace"), [Is].EqualTo("ucetnictvi.mde"))
        Assert.That(Hodnota(Registry.CurrentUser, Vario11 & "\Aplikace", "Aktualni_uzivatel"), [Is].EqualTo("Jan Novák"))
        Assert.That(Hodnota(Registry.CurrentUser, Vario11 & "\Aplikace", "SQL_login"), [Is].EqualTo("m`i"))
        Assert.That(Hodnota(Registry.CurrentUser, Vario11 & "\Aplikace", "Aktualni_firma"), [Is].EqualTo("Alfa s.r.o."))
        ' The current firm is stored under both the Vario Aplikace key and the PARK\EXE key.
        Assert.That(Hodnota(Registry.CurrentUser, "Software\PARK\EXE", "Aktualni_firma"), [Is].EqualTo("Alfa s.r.o."))
        Assert.That(Hodnota(Registry.CurrentUser, Vario11 & "\Moduly", "Aktualni_modul"), [Is].EqualTo("ucetnictvi"))
    End Sub

    ''' <summary>
    ''' Each case waits out the full polling time in Spust, because Access is never started. The
    ''' window must stay open, and the module keys must stay untouched.
    ''' </summary>
    <TestCase("jan", "", "Nelze spustit Vario, pokud není zadána firma nebo modul.")>
    <TestCase("eva", "sklad", "Špatně vyplněné jméno/heslo!")>
    Public Sub BezFirmyNeboSeSpatnymHeslemSeNespusti(ByVal heslo As String, ByVal modul As String, ByVal zprava As String)
        Spust(heslo, modul)
        Assert.That(Zpravy, [Is].EqualTo({zprava}))
        Assert.That(IO.File.Exists(Access), [Is].False)
        Assert.That(Podklice(Vario11 & "\Moduly"), [Is].EquivalentTo({"ucetnictvi", "sklad", "mzdy"}))
        Assert.That(Okno.IsDisposed, [Is].False)
    End Sub

    <Test> Public Sub RunTimeJeSamostatnyPrepinac()
        Otevri()
        Okno.chb_run_time.Checked = True
        ' The run-time switch must come as its own argument, right after the module path and
        ' before /wrkgrp.
        Assert.That(Spust("jan", "sklad").Take(3), [Is].EqualTo({Aplikace & "\sklad.mde", "/runtime", "/wrkgrp"}))
    End Sub

    <Test> Public Sub BezDoplnkuJenStandardni()
        Otevri()
        Okno.chb_bez_doplnku.Checked = True
        ' The non-null record shows that Access started. Menu Add-Ins must then hold only the
        ' standard entries, and objednavky.mda must not be copied.
        Assert.That(Spust("jan", "sklad"), [Is].Not.Null)
        Assert.That(Podklice(Vario11 & "\Menu Add-Ins"), [Is].EquivalentTo(Standardni))
        Assert.That(IO.File.Exists(Objednavky), [Is].False)
    End Sub

    ''' <summary>
    ''' The first start creates the user's copy of the keys with the add-ins. The second start,
    ''' without add-ins, must replace that copy's Menu Add-Ins with the standard entries.
    ''' </summary>
    <Test> Public Sub DalsiStartBezDoplnkuNahradiKopiiUzivatele()
        Spust("jan", "sklad")
        NactiRegistrZDisku() ' the next start is a new process
        Otevri()
        Okno.chb_bez_doplnku.Checked = True
        Spust("jan", "sklad")
        Assert.That(Podklice("Software\Altus\Vario\Jan_Novák\Menu Add-Ins"), [Is].EquivalentTo(Standardni))
    End Sub

    <TestCase(2, True)>
    <TestCase(1, False)>
    Public Sub DoplnekSeZBankyKopirujeJenPriJineVerzi(ByVal verze As Integer, ByVal zustane As Boolean)
        IO.File.Copy(IO.Path.Combine(Slozka, "Doplnky", "objednavky.mda"), Objednavky)
        Sql(Objednavky, "UPDATE Verze SET Verze = " & verze & "; CREATE TABLE Puvodni (x)")
        Spust("jan", "sklad")
        Assert.That(Zpravy, [Is].Empty)
        ' sqlite_master has one row named Puvodni exactly when the marker table is still there.
        Assert.That(CLng(Sql(Objednavky, "SELECT count(*) FROM sqlite_master WHERE name = 'Puvodni'")) = 1, [Is].EqualTo(zustane))
    End Sub

    ''' <summary>
    ''' What an earlier add-in's file leaves behind (an installed StartUp add-in with two versions or
    ''' that is no database, an installed add-in kept as a reference) does not keep a later add-in
    ''' from being installed.
    ''' </summary>
    <TestCase("dk_StartUp.mda", "INSERT INTO Verze VALUES (1)")>
    <TestCase("dk_StartUp.mda", "")>
    <TestCase("objednavky.mda", "UPDATE Verze SET ReferenceName = 1")>
    Public Sub DalsiDoplnekSeInstalujeBezOhleduNaPredchozi(ByVal soubor As String, ByVal prikaz As String)
        IO.File.Copy(IO.Path.Combine(Slozka, "Doplnky", soubor), IO.Path.Combine(Aplikace, soubor), True)
        ' An empty command replaces the file with plain text, so it is no database at all.
        If prikaz = "" Then IO.File.WriteAllText(IO.Path.Combine(Aplikace, soubor), "poškozený soubor") Else Sql(IO.Path.Combine(Aplikace, soubor), prikaz)
        IO.File.Copy(IO.Path.Combine(Slozka, "Doplnky", "objednavky.mda"), IO.Path.Combine(Slozka, "Doplnky", "faktury.mda"))
        ' The Faktury row uses '<<vše>>' for the last three text columns and 0 in the last column,
        ' where the event add-in test uses 1.
        Sql(StartUpData, "INSERT INTO Doplnky VALUES ('Faktury', 'faktury.mda', '<<vše>>', '<<vše>>', '<<vše>>', 0)")
        Spust("jan", "sklad")
        Assert.That(Zpravy, [Is].Empty)
        Assert.That(IO.File.Exists(IO.Path.Combine(Aplikace, "faktury.mda")), [Is].True)
    End Sub

    <Test> Public Sub NeregistrovanyUdalostniDoplnekHlasi()
        Sql(StartUpData, "INSERT INTO Doplnky VALUES ('Události', 'udalosti.mda', 'Jan Novák', '<<vše>>', '<<vše>>', 1)")
        Assert.That(Spust("jan", "sklad"), [Is].Not.Null)
        ' The start still goes ahead. The last message lists each add-in that could not be
        ' installed, with "; " after every name.
        Assert.That(Zpravy.Last(), [Is].EqualTo("Následující událostní doplňky, které mají být používány, nelze instalovat: Události; "))
    End Sub

    <Test> Public Sub LogoOtevreStrankuVyrobce()
        Dim explorer As String = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "stubs", "Zaznam", "bin", "explorer.exe.txt")
        IO.File.Delete(explorer)
        Otevri()
        ' OnMouseMove and OnClick are protected, so they are invoked through reflection to stand
        ' in for the mouse moving over the logo and clicking it.
        GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Okno.PictureBox1, {New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0)})
        Assert.That(Cursor.Current, [Is].EqualTo(Cursors.Hand))
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Okno.PictureBox1, {EventArgs.Empty})
        Assert.That(Zaznam(explorer), [Is].EqualTo({"http://www.vendor.example/index.php"}))
    End Sub

End Class
