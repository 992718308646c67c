Imports Microsoft.Win32

''' <summary>The Profily window, opened from the launcher or on its own.</summary>
Public Class PraceSProfily
    Inherits Pomocnik

    ''' <summary>
    ''' Button1 opens Profily as a modal dialog, so PerformClick blocks until that dialog closes.
    ''' All edits are therefore made in PriDialogu, which the helper's 20 ms timer runs once on the
    ''' first modal window that is not a message box.
    ''' </summary>
    <Test> Public Sub PrejmenovanyAktualniProfilSpoustecSleduje()
        Dim cestaArchivu As String = Nothing
        Otevri()
        PriDialogu = Sub(dialog)
                         Dim profily As Profily = CType(dialog, Profily)
                         ' Selecting "archiv" fills the path box, whose text is kept for the
                         ' assertion after the dialog returns. Selecting "hlavni" next makes it
                         ' the profile that btn_opravit renames to "centrala".
                         profily.lsb_profily.SelectedItem = "archiv"
                         cestaArchivu = profily.txt_cestaprofilu.Text
                         profily.lsb_profily.SelectedItem = "hlavni"
                         profily.txt_nazevprofilu.Text = "centrala"
                         profily.btn_opravit.PerformClick()
                         ' Closing the dialog is what lets Button1.PerformClick return; without it
                         ' the test would stay inside the modal loop.
                         profily.Close()
                     End Sub
        Okno.Button1.PerformClick()
        Assert.That(cestaArchivu, [Is].EqualTo(Slozka & "/Archiv"))
        ' The launcher must take over the rename. Its list shows "centrala" where "hlavni" was,
        ' and keeps it selected because it was the current profile.
        Assert.That(Polozky(Okno.cmb_profil), [Is].EqualTo({"archiv", "centrala"}))
        Assert.That(Okno.cmb_profil.Text, [Is].EqualTo("centrala"))
        Assert.That(Okno.lbl_datovaSlozka.Visible, [Is].False)
        ' Hodnota rereads the registry from disk, so this checks what was written. The renamed key
        ' keeps the data folder, and the old key must be gone.
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Profily\centrala", "Slozka_Dat"), [Is].EqualTo(Slozka & "/Data"))
        Assert.That(Registry.LocalMachine.OpenSubKey(Vario11 & "\Profily\hlavni"), [Is].Null)
        Assert.That(Zpravy, [Is].Empty)
    End Sub

    ''' <summary>
    ''' "Archiv" differs from the existing "archiv" only in case and is still refused, as an empty
    ''' name is. Each case expects exactly one message containing its text.
    ''' </summary>
    <TestCase("Archiv", "již existuje")>
    <TestCase("", "nemáte zadaný název profilu")>
    Public Sub PrejmenovaniNaJinyProfilNeboBezNazvuSeOdmitne(ByVal nazev As String, ByVal zprava As String)
        ' Profily is shown on its own, not as a dialog, so clicks return at once; only its message
        ' boxes block, and the timer answers them.
        Dim profily As New Profily
        profily.Show()
        profily.lsb_profily.SelectedItem = "hlavni"
        profily.txt_nazevprofilu.Text = nazev
        profily.btn_opravit.PerformClick()
        Assert.That(Zpravy, Has.One.Contains(zprava))
        Assert.That(profily.lsb_profily.Items, [Is].EquivalentTo({"archiv", "hlavni"}))
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Profily\archiv", "Slozka_Dat"), [Is].EqualTo(Slozka & "/Archiv"))
        ' With an empty name the subkey path would end at Profily itself, so the test also checks
        ' that no Slozka_Dat value landed on that key.
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Profily", "Slozka_Dat"), [Is].Null)
    End Sub

    ''' <summary>
    ''' The cases stop at successive checks: an empty name, a name clashing with "archiv" apart from
    ''' case, a folder the dialog does not accept as a Vario folder, and a No to the confirmation.
    ''' Odpoved is the answer given to every message box in the test.
    ''' </summary>
    <TestCase("", DialogResult.Yes, "nemáte zadaný název profilu")>
    <TestCase("Archiv", DialogResult.Yes, "již existuje")>
    <TestCase("novy", DialogResult.Yes, "není složkou Varia")>
    <TestCase("novy", DialogResult.No, "Opravdu chcete založit nový profil")>
    Public Sub NovyProfilSeNezalozi(ByVal nazev As String, ByVal naDotaz As DialogResult, ByVal zprava As String)
        Odpoved = naDotaz
        Dim profily As New Profily
        profily.Show()
        profily.txt_nazevprofilu.Text = nazev
        ' CreateDirectory returns the folder even if it already exists. The No case uses the
        ' sample's Data folder, which passes the folder check so that the question is asked; the
        ' other cases use a new, empty Archiv folder.
        profily.txt_cestaprofilu.Text = IO.Directory.CreateDirectory(IO.Path.Combine(Slozka, If(naDotaz = DialogResult.No, "Data", "Archiv"))).FullName
        profily.btn_novy.PerformClick()
        ' Only the last message is checked, because the No case reaches its question after the
        ' checks before it.
        Assert.That(Zpravy.Last(), Does.Contain(zprava))
        Assert.That(profily.lsb_profily.Items, [Is].EquivalentTo({"archiv", "hlavni"}))
    End Sub

    <Test> Public Sub ProfilSeZalozi_UloziASmaze()
        Dim nova As String = IO.Directory.CreateDirectory(IO.Path.Combine(Slozka, "Nova")).FullName
        ' An empty vario.mdw in the new folder is enough for it to pass the check that fails with
        ' "není složkou Varia".
        IO.File.WriteAllText(IO.Path.Combine(nova, "vario.mdw"), "")
        Dim profily As New Profily
        profily.Show()
        profily.txt_nazevprofilu.Text = "novy"
        profily.txt_cestaprofilu.Text = nova
        profily.btn_novy.PerformClick()
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Profily\novy", "Slozka_Dat"), [Is].EqualTo(nova))
        profily.lsb_profily.SelectedItem = "archiv"
        ' Editing "archiv" to point at the same folder must overwrite its Slozka_Dat in place.
        profily.txt_cestaprofilu.Text = nova
        profily.btn_opravit.PerformClick()
        Assert.That(Hodnota(Registry.LocalMachine, Vario11 & "\Profily\archiv", "Slozka_Dat"), [Is].EqualTo(nova))
        profily.lsb_profily.SelectedItem = "novy"
        profily.btn_smazat.PerformClick()
        Assert.That(profily.lsb_profily.Items, [Is].EquivalentTo({"archiv", "hlavni"}))
        ' The single expected message is the confirmation for the new profile, answered Yes by
        ' default; saving and deleting must show nothing.
        Assert.That(Zpravy, [Is].EqualTo({"Opravdu chcete založit nový profil podle vyplněných hodnot?"}))
    End Sub

End Class
