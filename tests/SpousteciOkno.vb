Imports Microsoft.Win32

''' <summary>The launcher's window: opening it, the update, and changing profile, user and firm.</summary>
Public Class SpousteciOkno
    Inherits Pomocnik

    ''' <summary>
    ''' Release=100 is the version the update tests expect VerzeExe to keep when nothing is copied,
    ''' so this start must run no update and show no message.
    ''' </summary>
    <Test> Public Sub OtevreniNabidneProfilyUzivateleFirmyAModulyUkazky()
        IO.File.WriteAllText(IO.Path.Combine(Data, "vario.ini"), "[Vario]" & vbCrLf & "Release=100" & vbCrLf)
        Otevri()
        Assert.That(Okno.Text, Does.StartWith("Vario - spuštění modulu, v. 1.0"))
        ' The write-right flag is expected true here, because nothing blocks the creation of the
        ' test subkey.
        Assert.That(PravoZapisuDoRegistru, [Is].True)
        Assert.That(Polozky(Okno.cmb_profil), [Is].EqualTo({"archiv", "hlavni"}))
        Assert.That(Okno.cmb_profil.Text, [Is].EqualTo("hlavni"))
        Assert.That(Okno.lbl_datovaSlozka.Visible, [Is].False)
        ' The user and firm lists are compared in order, so they must come sorted; the module
        ' lists are compared as sets.
        Assert.That(Polozky(Okno.cmb_uzivatel), [Is].EqualTo({"Eva Malá", "Jan Novák"}))
        Assert.That(Okno.cmb_uzivatel.Text, [Is].EqualTo("Eva Malá"))
        Assert.That(Polozky(Okno.cmb_firma), [Is].EqualTo({"Alfa s.r.o.", "Beta a.s.", "Gama v.o.s."}))
        Assert.That(Okno.cmb_firma.Text, [Is].EqualTo("Beta a.s."))
        Assert.That(Polozky(Okno.cmb_modul), [Is].EquivalentTo({"ucetnictvi", "sklad", "mzdy"}))
        Assert.That(Okno.cmb_modul.Text, [Is].EqualTo("sklad"))
        ' Opening alone already fills the Moduly_ZALOHA backup, including mzdy.
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Moduly_ZALOHA\mzdy", "Aplikace"), [Is].EqualTo("mzdy.mde"))
        Assert.That(Zpravy, [Is].Empty)
        Assert.That(Okno.btn_start.Enabled, [Is].True)
    End Sub

    <TestCase(True, False, New String() {"Alfa s.r.o.", "Beta a.s."}, New String() {"ucetnictvi", "sklad"})>
    <TestCase(False, True, New String() {"Gama v.o.s."}, New String() {"mzdy"})>
    Public Sub RadkyFiremAModuluPovolujiNeboZakazuji(ByVal povolitFirmy As Boolean, ByVal povolitModuly As Boolean, ByVal firmy() As String, ByVal moduly() As String)
        ' CInt(True) is -1 in Visual Basic, so multiplying by -1 stores 1 for True and 0 for
        ' False. For example, the first case stores Povolit_Firmy = 1 and Povolit_moduly = 0.
        Sql(StartUpData, "UPDATE Povolit_Zakazat SET Povolit_Firmy = " & CInt(povolitFirmy) * -1 & ", Povolit_moduly = " & CInt(povolitModuly) * -1)
        ' The current user and firm are set so that the firm list is Jan Novák's, and the module
        ' list is loaded for the first firm each case expects.
        Nastav(Registry.CurrentUser, "Software\PARK\EXE", "Aktualni_firma", firmy(0))
        Nastav(Registry.CurrentUser, Vario11 & "\Aplikace", "Aktualni_uzivatel", "Jan Novák")
        Otevri()
        Assert.That(Polozky(Okno.cmb_firma), [Is].EqualTo(firmy))
        Assert.That(Polozky(Okno.cmb_modul), [Is].EquivalentTo(moduly))
    End Sub

    ''' <summary>
    ''' By the lists the other tests expect for Jan Novák, he has no Gama v.o.s. and no mzdy. His
    ''' saved choices therefore cannot be selected, and both boxes stay empty.
    ''' </summary>
    <Test> Public Sub FirmaAModulKtereUzivatelNesmiSeVyprazdni()
        Nastav(Registry.CurrentUser, Vario11 & "\Aplikace", "Aktualni_uzivatel", "Jan Novák")
        Nastav(Registry.CurrentUser, "Software\PARK\EXE", "Aktualni_firma", "Gama v.o.s.")
        Nastav(Registry.CurrentUser, Vario11 & "\Moduly", "Aktualni_modul", "mzdy")
        Otevri()
        Assert.That(Okno.cmb_firma.Text, [Is].Empty)
        Assert.That(Okno.cmb_modul.Text, [Is].Empty)
    End Sub

    ''' <summary>
    ''' Without the Vario key the launcher reports and closes while opening, so the window is
    ''' disposed by the time Otevri returns.
    ''' </summary>
    <Test> Public Sub BezKliceVariaZpravaAKonec()
        Registry.LocalMachine.DeleteSubKeyTree("Software\Altus\Vario")
        Otevri()
        Assert.That(Zpravy, Has.Some.Contains("není nainstalováno Vario"))
        Assert.That(Okno.IsDisposed, [Is].True)
    End Sub

    <Test> Public Sub BezPravaZapisuVarovaniAOknoSeOtevre()
        ' A file where the test subkey would go makes its creation fail.
        IO.File.WriteAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"), "LocalMachine", "software", "altus", "vario", "park_testovaci"), "")
        ' The backup of an earlier start, which the launcher then only reads.
        Nastav(Registry.LocalMachine, Vario11 & "\Moduly_ZALOHA\sklad", "Aplikace", "sklad.mde")
        Otevri()
        ' The warning is the only message, and the window opens anyway.
        Assert.That(Zpravy, [Is].EqualTo({"Aktuálně přihlášený uživatel nemá právo zápisu do registru - tento spouštěč se bude chovat jako standardní program pro spuštění Varia."}))
        Assert.That(PravoZapisuDoRegistru, [Is].False)
        ' Without write rights the module list comes only from the existing backup key, which here
        ' holds just sklad.
        Assert.That(Polozky(Okno.cmb_modul), [Is].EqualTo({"sklad"}))
        Assert.That(Okno.cmb_modul.Text, [Is].EqualTo("sklad"))
    End Sub

    <Test> Public Sub NovejsiVerzeNaServeruSeZkopiruje()
        ' Release 101 is above the 100 of the sample. The copy source is the vario folder in
        ' Setup_101 under the data folder.
        IO.File.WriteAllText(IO.Path.Combine(Data, "vario.ini"), "[Vario]" & vbCrLf & "Release=101" & vbCrLf & "Stop=" & vbCrLf)
        Dim setup As String = IO.Directory.CreateDirectory(IO.Path.Combine(Data, "Setup_101", "vario")).FullName
        For Each soubor As String In {"Vario.mda", "novy.mde", "vario.ico"}
            IO.File.WriteAllText(IO.Path.Combine(setup, soubor), "101")
        Next
        Otevri()
        Assert.That(Zpravy, [Is].EqualTo({"Nalezl jsem na serveru novou verzi Varia (č. 101). Nyní dojde k aktualizaci."}))
        Assert.That(IO.File.ReadAllText(IO.Path.Combine(Aplikace, "novy.mde")), [Is].EqualTo("101"))
        Assert.That(IO.File.Exists(IO.Path.Combine(Aplikace, "Vario.mda")), [Is].True)
        ' Of the three files in the setup folder, the .mda and .mde must reach the application
        ' folder but vario.ico must not.
        Assert.That(IO.File.Exists(IO.Path.Combine(Aplikace, "vario.ico")), [Is].False)
        ' After an update the new number must be in both places: VerzeExe under HKCU and Verze
        ' under HKLM.
        Assert.That(Hodnota(Registry.CurrentUser, Vario11 & "\Aplikace", "VerzeExe"), [Is].EqualTo("101"))
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Aplikace", "Verze"), [Is].EqualTo("101"))
    End Sub

    ''' <summary>
    ''' There are two reasons to skip the update. In the first case vario.ldb, the Jet lock file,
    ''' sits in the application folder. In the second, Setup_101 holds no vario subfolder.
    ''' </summary>
    <TestCase(True, "neaktualizuji")>
    <TestCase(False, "nenašel jsem potřebný adresář")>
    Public Sub AktualizaceSeNeprovede(ByVal variobezi As Boolean, ByVal zprava As String)
        IO.File.WriteAllText(IO.Path.Combine(Data, "vario.ini"), "[Vario]" & vbCrLf & "Release=101" & vbCrLf & "Stop=" & vbCrLf)
        IO.Directory.CreateDirectory(IO.Path.Combine(Data, "Setup_101", If(variobezi, "vario", "jinde")))
        IO.File.WriteAllText(IO.Path.Combine(Data, "Setup_101", If(variobezi, "vario", "jinde"), "Vario.mda"), "101")
        If variobezi Then IO.File.WriteAllText(IO.Path.Combine(Aplikace, "vario.ldb"), "")
        Otevri()
        Assert.That(Zpravy, Has.Some.Contains(zprava))
        Assert.That(IO.File.Exists(IO.Path.Combine(Aplikace, "Vario.mda")), [Is].False)
        ' VerzeExe keeps its old value when nothing was copied.
        Assert.That(Hodnota(Registry.CurrentUser, Vario11 & "\Aplikace", "VerzeExe"), [Is].EqualTo("100"))
    End Sub

    <Test> Public Sub StopVIniZakazeSpusteni()
        ' The section and key names differ in case, and "release" has spaces around the "="; the
        ' test expects them read anyway. A non-empty Stop text must appear on its own line in a
        ' message and disable Start.
        IO.File.WriteAllText(IO.Path.Combine(Data, "vario.ini"), "[vario]" & vbCrLf & "release = 100" & vbCrLf & "STOP=Probíhá záloha dat" & vbCrLf)
        Otevri()
        Assert.That(Zpravy, Has.Some.Contains(vbCrLf & "Probíhá záloha dat" & vbCrLf))
        Assert.That(Okno.btn_start.Enabled, [Is].False)
    End Sub

    <Test> Public Sub ZmenaProfiluOveriSlozkuDatANactePrehledy()
        Otevri()
        ' The archiv folder is expected to fail the data check, which shows the label and disables
        ' all four controls.
        Okno.cmb_profil.Text = "archiv"
        Assert.That(Okno.lbl_datovaSlozka.Visible, [Is].True)
        Assert.That({Okno.cmb_uzivatel.Enabled, Okno.cmb_firma.Enabled, Okno.cmb_modul.Enabled, Okno.btn_start.Enabled}, Has.All.False)
        ' The StartUp data is changed while archiv is selected. The return to hlavni must then
        ' read the database again, so Delta a.s. takes Alfa's place and sorts between Beta and
        ' Gama.
        Sql(StartUpData, "UPDATE c_firmy SET Firma = 'Delta a.s.' WHERE Firma = 'Alfa s.r.o.'")
        Okno.cmb_profil.Text = "hlavni"
        Assert.That(Okno.lbl_datovaSlozka.Visible, [Is].False)
        Assert.That({Okno.cmb_uzivatel.Enabled, Okno.cmb_firma.Enabled, Okno.cmb_modul.Enabled, Okno.btn_start.Enabled}, Has.All.True)
        Assert.That(Polozky(Okno.cmb_uzivatel), [Is].EqualTo({"Eva Malá", "Jan Novák"}))
        Assert.That(Polozky(Okno.cmb_firma), [Is].EqualTo({"Beta a.s.", "Delta a.s.", "Gama v.o.s."}))
        ' After a profile change no firm is selected, and the module list stays empty until one
        ' is.
        Assert.That(Okno.cmb_firma.Text, [Is].Empty)
        Assert.That(Polozky(Okno.cmb_modul), [Is].Empty)
    End Sub

    <Test> Public Sub ZmenaUzivateleNacteJehoFirmyAModulyAVybraneNecha()
        Otevri()
        ' Switching to Jan Novák narrows both lists but keeps Beta a.s. and sklad selected,
        ' because both remain in his lists.
        Okno.cmb_uzivatel.Text = "Jan Novák"
        Assert.That(Polozky(Okno.cmb_firma), [Is].EqualTo({"Alfa s.r.o.", "Beta a.s."}))
        Assert.That(Polozky(Okno.cmb_modul), [Is].EquivalentTo({"ucetnictvi", "sklad"}))
        Assert.That(Okno.cmb_firma.Text, [Is].EqualTo("Beta a.s."))
        Assert.That(Okno.cmb_modul.Text, [Is].EqualTo("sklad"))
    End Sub

    <Test> Public Sub ZmenaFirmyNacteModulyFirmy()
        ' Before a firm is chosen, the added row does not touch the module list. Choosing Alfa
        ' s.r.o. must reload the list for that firm and leave out sklad.
        Sql(StartUpData, "INSERT INTO Moduly VALUES ('Jan Novák', 'Alfa s.r.o.', 'sklad')")
        Nastav(Registry.CurrentUser, Vario11 & "\Aplikace", "Aktualni_uzivatel", "Jan Novák")
        Otevri()
        Assert.That(Polozky(Okno.cmb_modul), [Is].EquivalentTo({"ucetnictvi", "sklad"}))
        Okno.cmb_firma.Text = "Alfa s.r.o."
        Assert.That(Polozky(Okno.cmb_modul), [Is].EqualTo({"ucetnictvi"}))
    End Sub

    <Test> Public Sub KonecZavreOkno()
        Otevri()
        Okno.btn_konec.PerformClick()
        Assert.That(Okno.IsDisposed, [Is].True)
    End Sub

End Class
