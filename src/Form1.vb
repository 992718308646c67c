Imports Microsoft.Win32
Imports System.IO
Imports System.Text

''' <summary>
''' Startup form that launches a database module in Microsoft Access. On load it resolves the
''' current profile's data folder, which may trigger a file update. It then opens the shared Jet
''' connection and fills the user, company and module lists according to allow/deny rules stored in
''' the add-on database. The start button rewrites the module and add-in registry keys to match what
''' the user may use, records the choices in HKCU, and starts MSACCESS.EXE with the workgroup,
''' credentials and profile on its command line.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Win32 INI reader. It writes the entry's text, or lpDefault when the entry is missing, into
    ''' the StringBuilder up to nSize characters. DejDatovouSlozku calls it twice with the same
    ''' 255-character buffer.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpApplicationName As String, ByVal lpKeyName As String, _
       ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer

    Private Sub PictureBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.DoubleClick

    End Sub

    ''' <summary>
    ''' The order of steps matters. NaplnProfily sets cmb_profil, which DejDatovouSlozku uses to
    ''' build its registry path. NaplnPovolitZakazat sets PovolovatFirmy and PovolovatModuly before
    ''' the fill routines read them. NaplnUzivatele sets cmb_uzivatel, which the company and module
    ''' queries filter on. ZazalohujModuly creates the backup key that NaplnModulyUzivatele lists
    ''' modules from.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = "Vario - spuštění modulu, v. " + Version()

        '#test>>
        If Command$ <> "" Then
            chb_run_time.Visible = True
            chb_bez_doplnku.Visible = True
            chb_kontrola.Visible = True
        End If
        '<<test#

        Dim poz_klic As RegistryKey

        ' PravoZapisuRegistry is expected to return one of three strings. Any other value leaves
        ' PravoZapisuDoRegistru at its previous value. With the flag False, ZazalohujModuly
        ' returns at once, so no module backup is written.
        Select Case PravoZapisuRegistry()
            Case "neni_Vario"
                MsgBox("Je mi líto, ale na tomto počítači není nainstalováno Vario", MsgBoxStyle.Exclamation)
                ' Application.Exit does not end this handler, so Exit Sub is needed to skip the
                ' rest of the load.
                Application.Exit()
                Exit Sub

            Case "nema"
                MsgBox("Aktuálně přihlášený uživatel nemá právo zápisu do registru - tento spouštěč se bude chovat jako standardní program pro spuštění Varia.", MsgBoxStyle.Exclamation)
                PravoZapisuDoRegistru = False

            Case "ma"
                PravoZapisuDoRegistru = True
        End Select

        NaplnProfily()

        OverDatovouSLozku()

        ' lbl_datovaSlozka doubles as the validity flag set by OverDatovouSLozku. It is hidden
        ' only when the workgroup file exists in the data folder, and every database step below
        ' depends on that.
        If lbl_datovaSlozka.Visible = False Then

            ' OleDbConnection accepts a new ConnectionString only while closed, so every reconnect
            ' in this form closes first. Closing an already closed connection does nothing. The
            ' workgroup file used here is park.mdw in the add-on data folder, and no user id is
            ' given.
            PripojeniMDWPark.Close()
            PripojeniMDWPark.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
            DatovaSlozkaDoplnek & "\dk_StartUp_data.mdb;Persist Security Info=False;Jet OLEDB:System database=" & _
            DatovaSlozkaDoplnek & "\park.mdw;"
            PripojeniMDWPark.Open()

            NaplnPovolitZakazat()
            NaplnUzivatele()

            NaplnFirmyUzivatele()

            ZazalohujModuly()
            NaplnModulyUzivatele()

            ' CreateSubKey makes sure the key exists, so the OpenSubKey that follows cannot return
            ' Nothing on a first run.
            poz_klic = Registry.CurrentUser.CreateSubKey("Software\PARK\EXE")
            poz_klic = Registry.CurrentUser.OpenSubKey("Software\PARK\EXE", True)

            ' Restores the company saved by btn_start_Click on the last launch. OtestujModulFirmu
            ' then clears it again if that company is no longer in the allowed list.
            cmb_firma.Text = poz_klic.GetValue("Aktualni_firma")
            poz_klic.Close()

            OtestujModulFirmu()

        End If

        ' ParametrStop holds the Stop entry of the INI file in the data folder. Any non-empty
        ' value blocks launching for this session, but the rest of the form still fills.
        If ParametrStop <> "" Then
            MsgBox("Je mi líto, ale v souboru Vario.ini jsem nalezl následující varování:" & vbCrLf & ParametrStop & vbCrLf & "Nemohu tedy pokračovat." & vbCrLf & "Kontaktujte vašeho systémového administrátora.", MsgBoxStyle.Exclamation)
            btn_start.Enabled = False
        End If

        ' Focus goes to the password box because user, company and module are normally restored
        ' from the registry.
        txt_heslo.Focus()

    End Sub

    Private Sub cmb_firma_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_firma.SelectedIndexChanged

        ' A company change clears the module list and rebuilds it, because module rules are
        ' evaluated per company.
        NaplnModulyUzivatele(True)

    End Sub

    ''' <summary>
    ''' Lists every profile, taken as the subkey names of the HKLM Profily key, both as items and as
    ''' autocomplete entries. It then preselects the profile saved in HKCU by UlozProfilModul. There
    ''' is no error handler here, so a missing HKLM key makes poz_klic Nothing and the resulting
    ''' exception leaves the caller.
    ''' </summary>
    Private Sub NaplnProfily()

        '//hromada vecí, které je nutné zresetovat, aby vše bylo korektně

        cmb_profil.Text = ""
        cmb_profil.Items.Clear()
        cmb_profil.AutoCompleteCustomSource.Clear()

        Dim poz_klic As Microsoft.Win32.RegistryKey
        Dim pocetProfilu As Integer

        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily", False)

        pocetProfilu = poz_klic.GetSubKeyNames.Length()

        For i = 0 To pocetProfilu - 1
            cmb_profil.Items.Add(poz_klic.GetSubKeyNames(i))
            cmb_profil.AutoCompleteCustomSource.Add(poz_klic.GetSubKeyNames(i))

        Next i

        ' If HKCU holds no Aktualni_profil value, GetValue returns Nothing and the profile box
        ' stays empty. The data-folder lookup then uses the bare Profily key path.
        poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Profily", False)

        cmb_profil.Text = poz_klic.GetValue("Aktualni_profil")

    End Sub

    ''' <summary>
    ''' Needs PripojeniMDWPark to be open. Each c_uzivatele row for the selected profile adds its
    ''' first column as a user name, sorted by the jmeno column. The user last saved in HKCU is then
    ''' put back into the text, whether or not it is in the list.
    ''' </summary>
    Private Sub NaplnUzivatele()

        Dim poz_klic As Microsoft.Win32.RegistryKey
        Dim sql_prikaz As OleDb.OleDbCommand
        Dim dtr_sql_vystup As OleDb.OleDbDataReader

        ' A missing workgroup file means the connection was not reopened for this profile, so the
        ' old user list is kept.
        If lbl_datovaSlozka.Visible = True Then Exit Sub

        poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Aplikace\", False)

        PosledniUzivatel = poz_klic.GetValue("Aktualni_uzivatel")

        cmb_uzivatel.Items.Clear()

        sql_prikaz = New OleDb.OleDbCommand("select * from c_uzivatele WHERE Profil = ? ORDER BY jmeno ", PripojeniMDWPark)
        ' OleDb binds ? placeholders by position, not by name, so the order of AddWithValue calls
        ' must follow the order of the placeholders in the SQL.
        sql_prikaz.Parameters.AddWithValue("@Profil", cmb_profil.Text)

        dtr_sql_vystup = sql_prikaz.ExecuteReader()


        Do While dtr_sql_vystup.Read()

            cmb_uzivatel.Items.Add(dtr_sql_vystup.Item(0))
        Loop
        dtr_sql_vystup.Close()

        sql_prikaz = Nothing

        cmb_uzivatel.Text = PosledniUzivatel

    End Sub

    ''' <summary>
    ''' Builds the company list for the selected profile and user. If the user has no row at all in
    ''' Firmy, every company in c_firmy for the profile is offered. Otherwise each company is
    ''' checked for a (user, company, profile) row in Firmy, and PovolovatFirmy decides whether such
    ''' a row allows or hides it. Example: the user has a row only for company A. With
    ''' PovolovatFirmy True the list is just A. With False it is every company except A.
    ''' </summary>
    Private Sub NaplnFirmyUzivatele()


        On Error GoTo Chyba
        Dim sql_prikaz As OleDb.OleDbCommand
        Dim sql_prikaz_2 As OleDb.OleDbCommand
        Dim sql_prikaz_3 As OleDb.OleDbCommand
        Dim platiFiltrovaniFirem As Boolean
        Dim platiDana_firma As Boolean
        Dim dtr_sql_vystupFirmy As OleDb.OleDbDataReader
        Dim dtr_sql_vystupFirmyUzivatel As OleDb.OleDbDataReader
        Dim dtr_sql_vystupFirmyUzivatel_2 As OleDb.OleDbDataReader

        cmb_firma.Items.Clear()
        cmb_firma.Text = ""

        sql_prikaz = New OleDb.OleDbCommand("select * from c_firmy WHERE Profil LIKE ? ORDER BY Firma", PripojeniMDWPark)
        sql_prikaz.Parameters.AddWithValue("@Profil", cmb_profil.Text)

        dtr_sql_vystupFirmy = sql_prikaz.ExecuteReader()

        sql_prikaz_2 = New OleDb.OleDbCommand("select * from Firmy WHERE Uzivatel LIKE ?", PripojeniMDWPark)
        sql_prikaz_2.Parameters.AddWithValue("@Uzivatel", cmb_uzivatel.Text)

        dtr_sql_vystupFirmyUzivatel = sql_prikaz_2.ExecuteReader()

        platiFiltrovaniFirem = False

        ' The loop only detects whether at least one row exists. That is the sole condition for
        ' switching from the unfiltered list to per-company checks.
        Do While dtr_sql_vystupFirmyUzivatel.Read()
            platiFiltrovaniFirem = True     '//ověřeno zmíněným ustanovením, že uživatel nemusí mít firmu
        Loop

        dtr_sql_vystupFirmyUzivatel.Close()

        Do While dtr_sql_vystupFirmy.Read()

            If platiFiltrovaniFirem = True Then

                ' This check includes the profile, but the test above does not. A user whose Firmy
                ' rows all belong to another profile still switches to filtered mode here, and
                ' then matches no company in this profile.
                sql_prikaz_3 = New OleDb.OleDbCommand("select * from Firmy WHERE Uzivatel LIKE ? AND Firma LIKE ? AND Profil LIKE ?", PripojeniMDWPark)
                sql_prikaz_3.Parameters.AddWithValue("@Uzivatel", cmb_uzivatel.Text)
                sql_prikaz_3.Parameters.AddWithValue("@Firma", dtr_sql_vystupFirmy.Item(0))
                sql_prikaz_3.Parameters.AddWithValue("@Profil", cmb_profil.Text)

                dtr_sql_vystupFirmyUzivatel_2 = sql_prikaz_3.ExecuteReader()

                platiDana_firma = False

                Do While dtr_sql_vystupFirmyUzivatel_2.Read()
                    platiDana_firma = True
                Loop

                ' Allow mode lists only companies that have a matching row. Deny mode lists only
                ' companies without one.
                If PovolovatFirmy = True Then

                    If platiDana_firma = True Then        '//Povolovat firmy, platí tam v DB
                        cmb_firma.Items.Add(dtr_sql_vystupFirmy.Item(0))
                    Else

                    End If
                Else
                    If platiDana_firma = True Then          '//Nepovolovat firmy, platí tam v DB

                    Else
                        cmb_firma.Items.Add(dtr_sql_vystupFirmy.Item(0))
                    End If
                End If


                dtr_sql_vystupFirmyUzivatel_2.Close()

                sql_prikaz_3 = Nothing

            Else
                cmb_firma.Items.Add(dtr_sql_vystupFirmy.Item(0))
            End If
        Loop
        dtr_sql_vystupFirmy.Close()

        sql_prikaz = Nothing

        Exit Sub

' On any error the message is shown and the list keeps whatever was added before the failure.
Chyba:
        MsgBox(Err.Description)

    End Sub

    ''' <summary>
    ''' Loads the two rule flags used by the company and module fills. Every row of Povolit_Zakazat
    ''' overwrites both flags, so the last row read wins. An empty table leaves the flags at their
    ''' previous values.
    ''' </summary>
    Private Sub NaplnPovolitZakazat()


        On Error GoTo Chyba
        ' The second statement replaces the first, so a failure while reconnecting is silently
        ' skipped. The handler comes back into force after the Open call.
        On Error Resume Next
        Dim sql_prikaz As OleDb.OleDbCommand
        Dim dtr_sql_vystup As OleDb.OleDbDataReader


        PripojeniMDWPark.Close()
        PripojeniMDWPark.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
        DatovaSlozkaDoplnek & "\dk_StartUp_data.mdb;Persist Security Info=False;Jet OLEDB:System database=" & _
        DatovaSlozkaDoplnek & "\park.mdw;"
        PripojeniMDWPark.Open()

        On Error GoTo Chyba

        ' Clearing the company list here means it must always be followed by NaplnFirmyUzivatele,
        ' as Form1_Load does.
        cmb_firma.Items.Clear()
        cmb_firma.Text = ""

        sql_prikaz = New OleDb.OleDbCommand("select * from Povolit_Zakazat", PripojeniMDWPark)

        dtr_sql_vystup = sql_prikaz.ExecuteReader()

        Do While dtr_sql_vystup.Read()
            PovolovatFirmy = dtr_sql_vystup.Item("Povolit_Firmy")
            PovolovatModuly = dtr_sql_vystup.Item("Povolit_moduly")
        Loop

        sql_prikaz = Nothing
        Exit Sub

Chyba:
        MsgBox(Err.Description)

    End Sub

    ''' <summary>
    ''' The workgroup file in the data folder is the test of a usable profile. Callers read the
    ''' label's visibility instead of a return value.
    ''' </summary>
    Private Sub OverDatovouSLozku()

        DejDatovouSlozku()

        lbl_datovaSlozka.Visible = True

        If File.Exists(DatovaSlozka & "\Vario.mdw") = True Then
            lbl_datovaSlozka.Visible = False

        Else
            lbl_datovaSlozka.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Reads every path this form uses from the registry: the data folder for the selected profile,
    ''' the add-on data subfolder, the application folder and the Access folder. It reads the
    ''' release number and the stop text from the INI file in the data folder. When the release
    ''' there is higher than the one recorded in HKCU, it copies the new application files from the
    ''' server before anything else loads.
    ''' </summary>
    Private Sub DejDatovouSlozku()

        On Error GoTo Chyba

        Dim poz_klic As Microsoft.Win32.RegistryKey
        Dim objRIniFile As New System.Text.StringBuilder(255)


        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily\" & cmb_profil.Text, False)
        DatovaSlozka = poz_klic.GetValue("Slozka_Dat")

        ' Removes a single trailing backslash: "D:\Data\" becomes "D:\Data". An empty or missing
        ' value makes Mid start at 0, which raises an error. The handler then shows its message
        ' and the later paths stay unset.
        If Mid(DatovaSlozka, Len(DatovaSlozka), 1) = "\" Then
            DatovaSlozka = Mid(DatovaSlozka, 1, Len(DatovaSlozka) - 1)
        End If

        poz_klic.Close()

        ' DatovaSlozkaDoplnek keeps its trailing backslash. Connection strings that append
        ' "\dk_StartUp_data.mdb" therefore produce a doubled separator, such as
        ' "D:\Data\data_doplnku\\dk_StartUp_data.mdb".
        DatovaSlozkaDoplnek = DatovaSlozka & "\data_doplnku\"

        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Aplikace", False)
        CestaVario = poz_klic.GetValue("Slozka_Varia")
        poz_klic.Close()


        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Aplikace\", False)

        CestaAccess = poz_klic.GetValue("Slozka_Accessu")


        poz_klic.Close()

        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Aplikace\", False)

        ' A missing Release entry yields the default "0", so VerzeVarioData is 0 and no update
        ' runs. Non-numeric text makes CLng raise an error that jumps to Chyba.
        GetPrivateProfileString("Vario", "Release", "0", objRIniFile, 255, DatovaSlozka & "\vario.ini")

        VerzeVarioData = CLng(objRIniFile.ToString)

        ' The same buffer is reused. With an empty default, ParametrStop is empty when the INI has
        ' no Stop entry.
        GetPrivateProfileString("Vario", "Stop", "", objRIniFile, 255, DatovaSlozka & "\vario.ini")

        ParametrStop = objRIniFile.ToString

        poz_klic.Close()

        poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Aplikace\", True)

        ' On the first run for this Windows user, the server release is recorded as the installed
        ' one. A fresh user therefore never triggers a copy.
        If poz_klic.GetValue("VerzeExe") = Nothing Then

            VerzeVarioExe = VerzeVarioData
            poz_klic.SetValue("VerzeExe", CStr(VerzeVarioData))
        Else
            VerzeVarioExe = poz_klic.GetValue("VerzeExe")
        End If

        poz_klic.Close()

        ' Example: the INI says Release=512 and HKCU VerzeExe is 510, so the update branch runs.
        ' If HKCU also says 512, nothing happens.
        If VerzeVarioData > VerzeVarioExe Then

            ' A .ldb lock file next to the application database means Jet still has it open, or it
            ' was not closed cleanly. Overwriting the files then is refused.
            If File.Exists(CestaVario & "\vario.ldb") = True Then

                MsgBox("Na serveru je nová verze Varia, ale v současné chvíli vaše Vario je buď spuštěné, nebo nebylo korektně ukončeno - proto neaktualizuji.", MsgBoxStyle.Critical)
            Else

                ' The update source is the folder "Setup_<release>" under the data folder. For
                ' release 512 that is "Setup_512". The check looks for the .mda library inside it.
                If File.Exists(DatovaSlozka & "\Setup_" & VerzeVarioData & "\vario\Vario.mda") Then

                    MsgBox("Nalezl jsem na serveru novou verzi Varia (č. " & VerzeVarioData & "). Nyní dojde k aktualizaci.", MsgBoxStyle.Information)

                    aktualizace.Show()

                    Dim info As New DirectoryInfo(DatovaSlozka & "\Setup_" & VerzeVarioData & "\vario")
                    Dim fileNames As FileInfo() = info.GetFiles()

                    Dim Fi As FileInfo

                    ' Every file in the setup subfolder except the icon is copied over the
                    ' application folder, replacing existing files.
                    For Each Fi In fileNames

                        If Fi.Name <> "vario.ico" Then
                            File.Copy(DatovaSlozka & "\Setup_" & VerzeVarioData & "\vario\" & Fi.Name, CestaVario & "\" & Fi.Name, True)
                        End If

                    Next

                    ' The new release is written to HKCU first so this user will not update again.
                    ' The HKLM copy is attempted with errors ignored, because a user without
                    ' machine-wide write rights must still finish the update.
                    poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Aplikace\", True)

                    poz_klic.SetValue("VerzeExe", CStr(VerzeVarioData))

                    poz_klic.Close()

                    On Error Resume Next

                    poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Aplikace\", True)

                    poz_klic.SetValue("Verze", CStr(VerzeVarioData))

                    poz_klic.Close()

                    On Error GoTo Chyba

                    aktualizace.Hide()

                Else

                    MsgBox("Podle aktuálního nastavení by se mělo aktualizovat Vario na verzi " & VerzeVarioData & ", ale nenašel jsem potřebný adresář. Kontaktujte vašeho systémového administrátora.", MsgBoxStyle.Critical)

                End If


            End If

        End If

        Exit Sub

Chyba:

        MsgBox("DejDatovouSlozku" & vbCrLf & Err.Description & vbCrLf & "Profil: " & cmb_profil.Text & vbCrLf & "CestaVario: " & CestaVario & vbCrLf & "CestaAccess: " & CestaAccess & vbCrLf & "DatovaSlozkaDoplnek: " & DatovaSlozkaDoplnek)

    End Sub

    ''' <summary>
    ''' Copies every module subkey and its values from the live Moduly key into Moduly_ZALOHA.
    ''' Entries are only added or overwritten, never removed, so the backup keeps every module ever
    ''' seen. It must have run before NaplnMudulyVRegistrech deletes Moduly and rebuilds it from
    ''' this backup.
    ''' </summary>
    Private Sub ZazalohujModuly()
        Dim i, j As Integer
        Dim poz_klic_start_puvodni As Microsoft.Win32.RegistryKey
        Dim poz_klic_Vario_11 As Microsoft.Win32.RegistryKey
        Dim poz_klic_zaloha As Microsoft.Win32.RegistryKey
        Dim pocetModulu As Integer
        Dim klicPrenosu As Microsoft.Win32.RegistryKey
        Dim ZalohaExistuje As Boolean

        If PravoZapisuDoRegistru = False Then Exit Sub

        poz_klic_start_puvodni = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly", False)
        poz_klic_Vario_11 = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0", True)

        pocetModulu = poz_klic_Vario_11.SubKeyCount

        ZalohaExistuje = False
        For i = 0 To pocetModulu - 1

            If poz_klic_Vario_11.GetSubKeyNames(i) = "Moduly_ZALOHA" Then
                ZalohaExistuje = True
            End If
        Next

        If ZalohaExistuje = True Then

        Else
            poz_klic_Vario_11.CreateSubKey("Moduly_ZALOHA")
        End If

        poz_klic_Vario_11.Close()
        poz_klic_zaloha = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly_ZALOHA", True)

        pocetModulu = poz_klic_start_puvodni.SubKeyCount

        For i = 0 To pocetModulu - 1

            poz_klic_zaloha = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly_ZALOHA", True)

            poz_klic_zaloha.CreateSubKey(poz_klic_start_puvodni.GetSubKeyNames(i))

            poz_klic_zaloha.Close()

            poz_klic_zaloha = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly_ZALOHA\" & poz_klic_start_puvodni.GetSubKeyNames(i), True)

            klicPrenosu = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly\" & poz_klic_start_puvodni.GetSubKeyNames(i), False)

            For j = 0 To klicPrenosu.ValueCount - 1

                ' SetValue without a kind infers the registry type from the .NET value returned by
                ' GetValue. The copy's type can therefore differ from the source's, for example an
                ' expandable string arrives already expanded.
                poz_klic_zaloha.SetValue(klicPrenosu.GetValueNames(j), klicPrenosu.GetValue(klicPrenosu.GetValueNames(j)))

            Next

            klicPrenosu.Close()

            poz_klic_zaloha.Close()

        Next

        poz_klic_start_puvodni.Close()

    End Sub

    ''' <summary>
    ''' Rebuilds the module list for the current user and company from the backup key, not the live
    ''' Moduly key. The live key may already have been trimmed by an earlier launch. The filtering
    ''' is the same allow/deny scheme as companies, using PovolovatModuly. A Moduly row whose Firma
    ''' is the literal '&lt;&lt;vše&gt;&gt;' counts for every company. The module saved in HKCU is
    ''' preselected when it is offered.
    ''' </summary>
    Private Sub NaplnModulyUzivatele(Optional ByVal PoZmene As Boolean = False)

        On Error GoTo Chyba

        On Error Resume Next

        Dim sql_prikaz As OleDb.OleDbCommand
        Dim sql_prikaz2 As OleDb.OleDbCommand
        Dim poz_klic As Microsoft.Win32.RegistryKey
        Dim i As Integer
        Dim povolenoProFirmu, platiPrirazenyModul As Boolean
        Dim dtr_sql_vystup As OleDb.OleDbDataReader
        Dim dtr_sql_dalsi_vystup As OleDb.OleDbDataReader
        Dim vychoziModul_pokus As String

        PripojeniMDWPark.Close()
        PripojeniMDWPark.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
        DatovaSlozkaDoplnek & "\dk_StartUp_data.mdb;Persist Security Info=False;Jet OLEDB:System database=" & _
        DatovaSlozkaDoplnek & "\park.mdw;"
        PripojeniMDWPark.Open()

        On Error GoTo Chyba

        cmb_modul.Text = ""
        cmb_modul.Items.Clear()
        cmb_modul.Text = ""

        ' With no company selected the module list stays empty, and btn_start_Click refuses to
        ' launch.
        If cmb_firma.Text = "" Then Exit Sub

        poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Moduly", False)
        vychoziModul_pokus = poz_klic.GetValue("Aktualni_modul")
        poz_klic.Close()

        ' Moduly_ZALOHA exists only after ZazalohujModuly has run with write rights. If it is
        ' missing, the next access fails and the handler shows the error.
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly_ZALOHA", False)

        Dim pocetModulu As Integer

        pocetModulu = poz_klic.GetSubKeyNames.Length()

        sql_prikaz = New OleDb.OleDbCommand("select * from Moduly WHERE Uzivatel LIKE ?", PripojeniMDWPark)
        sql_prikaz.Parameters.AddWithValue("@Uzivatel", cmb_uzivatel.Text)
        dtr_sql_vystup = sql_prikaz.ExecuteReader()

        platiPrirazenyModul = False
        Do While dtr_sql_vystup.Read()

            platiPrirazenyModul = True
        Loop
        dtr_sql_vystup.Close()
        For i = 0 To pocetModulu - 1

            If platiPrirazenyModul = True Then
                ' For a module named "M" and company "C", a row matches when Uzivatel is the user,
                ' Modul is "M", and Firma is either "C" or '<<vše>>'.
                sql_prikaz2 = New OleDb.OleDbCommand("select * from Moduly WHERE Uzivatel LIKE ? AND (Firma LIKE ? OR Firma = '<<vše>>') AND Modul LIKE ?", PripojeniMDWPark)
                sql_prikaz2.Parameters.AddWithValue("@Uzivatel", cmb_uzivatel.Text)
                sql_prikaz2.Parameters.AddWithValue("@Firma", cmb_firma.Text)
                sql_prikaz2.Parameters.AddWithValue("@Modul", poz_klic.GetSubKeyNames(i))
                dtr_sql_dalsi_vystup = sql_prikaz2.ExecuteReader()

                povolenoProFirmu = False

                Do While dtr_sql_dalsi_vystup.Read()

                    povolenoProFirmu = True
                Loop

                If PovolovatModuly = True Then 'Povolovat moduly

                    If povolenoProFirmu = True Then 'platí nastavení v DB

                        cmb_modul.Items.Add(poz_klic.GetSubKeyNames(i))
                        If poz_klic.GetSubKeyNames(i) = vychoziModul_pokus Then
                            cmb_modul.Text = vychoziModul_pokus
                        End If
                    Else
                    End If
                Else

                    If povolenoProFirmu = True Then 'platí nastavení v DB

                    Else
                        cmb_modul.Items.Add(poz_klic.GetSubKeyNames(i))
                        If poz_klic.GetSubKeyNames(i) = vychoziModul_pokus Then
                            cmb_modul.Text = vychoziModul_pokus

                        End If
                    End If
                End If

                dtr_sql_dalsi_vystup.Close()

            Else
                ' In unfiltered mode the saved module is assigned on every pass, even if it is not
                ' an item. OtestujModulFirmu clears such text where it is called.
                cmb_modul.Items.Add(poz_klic.GetSubKeyNames(i))
                cmb_modul.Text = vychoziModul_pokus
            End If

        Next

        poz_klic.Close()

        Exit Sub
Chyba:
        MsgBox(Err.Description)
    End Sub

    ''' <summary>
    ''' Clears the company or module text when it does not equal any list item. A value restored
    ''' from the registry or typed by hand then cannot survive once it is no longer allowed.
    ''' </summary>
    Private Sub OtestujModulFirmu()

        Dim i As Integer
        Dim firma_ANO, modul_ANO As Boolean

        firma_ANO = False
        modul_ANO = False

        For i = 0 To cmb_firma.Items.Count - 1

            If cmb_firma.Items.Item(i) = cmb_firma.Text Then
                firma_ANO = True
            End If
        Next

        For i = 0 To cmb_modul.Items.Count - 1

            If cmb_modul.Items.Item(i) = cmb_modul.Text Then
                modul_ANO = True
            End If
        Next

        If firma_ANO = False Then cmb_firma.Text = ""
        If modul_ANO = False Then cmb_modul.Text = ""

    End Sub

    ''' <summary>
    ''' Checks the typed user name and password by opening the add-on data database with the main
    ''' workgroup file from the data folder and those credentials. Jet rejects the open when they
    ''' are wrong. Any error returns False, including a failure of the test query.
    ''' </summary>
    Private Function OverJmenoHeslo() As Boolean


        On Error GoTo Chyba
        Dim objConnection As OleDb.OleDbConnection
        Dim selectCommand As OleDb.OleDbCommand
        Dim selectDataReader As OleDb.OleDbDataReader

        objConnection = New OleDb.OleDbConnection
        objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
        DatovaSlozkaDoplnek & "\dk_StartUp_data.mdb;Persist Security Info=False;Jet OLEDB:System database=" & _
        DatovaSlozka & "\Vario.mdw;User Id=" & cmb_uzivatel.Text & _
        ";Password=" & txt_heslo.Text & ";"
        objConnection.Open()

        selectCommand = New OleDb.OleDbCommand("select * from c_firmy ORDER BY Firma", objConnection)

        selectDataReader = selectCommand.ExecuteReader()

        selectDataReader.Close()

        objConnection.Close()

        OverJmenoHeslo = True

        Exit Function

Chyba:
        OverJmenoHeslo = False

        objConnection.Close()

    End Function

    ''' <summary>
    ''' Switching the profile re-resolves every path, which can also run the update in
    ''' DejDatovouSlozku. It then enables or disables the selection controls according to whether
    ''' the workgroup file was found.
    ''' </summary>
    Private Sub cmb_profil_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_profil.SelectedIndexChanged


        OverDatovouSLozku()

        If lbl_datovaSlozka.Visible = False Then

            cmb_firma.Enabled = True
            cmb_modul.Enabled = True
            cmb_uzivatel.Enabled = True

            btn_start.Enabled = True

            PripojeniMDWPark.Close()
            PripojeniMDWPark.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
            DatovaSlozkaDoplnek & "\dk_StartUp_data.mdb;Persist Security Info=False;Jet OLEDB:System database=" & _
            DatovaSlozkaDoplnek & "\park.mdw;"
            PripojeniMDWPark.Open()

            ' Companies and modules are filled before NaplnUzivatele, so they are built with
            ' whatever user name cmb_uzivatel holds at that moment.
            ZazalohujModuly()
            NaplnFirmyUzivatele()
            NaplnModulyUzivatele()
        Else
            cmb_firma.Enabled = False
            cmb_modul.Enabled = False
            cmb_uzivatel.Enabled = False

            btn_start.Enabled = False

        End If

        NaplnUzivatele()

    End Sub

    ''' <summary>
    ''' Both fill routines clear their combos. The previous texts are saved and put back, then
    ''' OtestujModulFirmu drops whichever of them the new user may not use.
    ''' </summary>
    Private Sub cmb_uzivatel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_uzivatel.SelectedIndexChanged

        Dim docasnyFirma, docasnyModul As String

        docasnyFirma = cmb_firma.Text
        docasnyModul = cmb_modul.Text

        NaplnFirmyUzivatele()
        NaplnModulyUzivatele()

        cmb_firma.Text = docasnyFirma
        cmb_modul.Text = docasnyModul

        OtestujModulFirmu()

    End Sub

    ''' <summary>
    ''' Launch path: validate the input, check the credentials, rebuild the module and add-in
    ''' registry keys for this selection, write the Access profile entries, store the choices in
    ''' HKCU, start Access and quit. Resume Next covers the whole handler, so a failing registry
    ''' step is skipped and the launch still proceeds.
    ''' </summary>
    Private Sub btn_start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_start.Click

        On Error Resume Next

        Dim poz_klic As Microsoft.Win32.RegistryKey
        Dim cestaModulu As String
        Dim ExeStart As String


        ' An empty user only shows a message here. The credential check below then decides whether
        ' to stop.
        If cmb_uzivatel.Text = "" Then
            MsgBox("Špatně vyplněné jméno/heslo!", MsgBoxStyle.Exclamation)
        End If

        If cmb_firma.Text = "" Or cmb_modul.Text = "" Then
            MsgBox("Nelze spustit Vario, pokud není zadána firma nebo modul.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If OverJmenoHeslo() = True Then
        Else
            MsgBox("Špatně vyplněné jméno/heslo!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        PripojeniMDWPark.Close()
        PripojeniMDWPark.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
        DatovaSlozkaDoplnek & "\dk_StartUp_data.mdb;Persist Security Info=False;Jet OLEDB:System database=" & _
        DatovaSlozkaDoplnek & "\park.mdw;"
        PripojeniMDWPark.Open()


        ' UlozProfilModul saves the selection. NaplnMudulyVRegistrech rebuilds Moduly from the
        ' offered items. ZazalohujDoplnky must run before ObnovDoplnky, because ObnovDoplnky
        ' deletes the live Menu Add-Ins key and refills it from that backup.
        UlozProfilModul()
        NaplnMudulyVRegistrech()
        ZazalohujDoplnky()
        ObnovDoplnky()

        ' The module's Aplikace value is the file name, relative to the application folder, that
        ' Access opens. It is read only after NaplnMudulyVRegistrech has recreated the module key.
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly\" & cmb_modul.Text, False)
        cestaModulu = poz_klic.GetValue("Aplikace")
        poz_klic.Close()

        poz_klic = Registry.CurrentUser.CreateSubKey("Software\PARK\EXE")
        poz_klic = Registry.CurrentUser.OpenSubKey("Software\PARK\EXE", True)
        poz_klic.SetValue("Aktualni_firma", cmb_firma.Text)
        poz_klic.Close()

        ' Spaces in the user name become underscores for key and profile names, so "a b" becomes
        ' "a_b". A per-user key left from an earlier launch under the application's parent key is
        ' deleted. Profile values named after the user are removed from the Access Profiles keys
        ' of all three Office versions checked.
        If ExistujeCestaRegistru("HKLM", "Software\Altus\Vario", Replace(cmb_uzivatel.Text, " ", "_")) Then

            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario", True)

            poz_klic.DeleteSubKeyTree(Replace(cmb_uzivatel.Text, " ", "_"))

            poz_klic.Close()

        End If

        If ExistujeCestaRegistru("HKLM", "Software\Microsoft\Office\11.0\Access\Profiles", Replace(cmb_uzivatel.Text, " ", "_")) Then
            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\11.0\Access\Profiles", True)

            poz_klic.DeleteValue(Replace(cmb_uzivatel.Text, " ", "_"))

            poz_klic.Close()
        End If

        If ExistujeCestaRegistru("HKLM", "Software\Microsoft\Office\10.0\Access\Profiles", Replace(cmb_uzivatel.Text, " ", "_")) Then
            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\10.0\Access\Profiles", True)

            poz_klic.DeleteValue(Replace(cmb_uzivatel.Text, " ", "_"))

            poz_klic.Close()
        End If

        If ExistujeCestaRegistru("HKLM", "Software\Microsoft\Office\9.0\Access\Profiles", Replace(cmb_uzivatel.Text, " ", "_")) Then
            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\9.0\Access\Profiles", True)

            poz_klic.DeleteValue(Replace(cmb_uzivatel.Text, " ", "_"))

            poz_klic.Close()
        End If

        ' Each value points Access at "SOFTWARE\...\<user>" under the application's parent key.
        ' The launch below selects it with /profile.
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\11.0\Access\Profiles", True)

        poz_klic.SetValue(Replace(cmb_uzivatel.Text, " ", "_"), "SOFTWARE\Altus\Vario\" & Replace(cmb_uzivatel.Text, " ", "_"))

        poz_klic.Close()

        If ExistujeCestaRegistru("HKLM", "Software\Microsoft\Office", "11.0") Then

            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\11.0\Access\Profiles", True)

            poz_klic.SetValue(Replace(cmb_uzivatel.Text, " ", "_"), "SOFTWARE\Altus\Vario\" & Replace(cmb_uzivatel.Text, " ", "_"))

            poz_klic.Close()

        End If

        If ExistujeCestaRegistru("HKLM", "Software\Microsoft\Office", "10.0") Then

            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office\10.0\Access\Profiles", True)

            poz_klic.SetValue(Replace(cmb_uzivatel.Text, " ", "_"), "SOFTWARE\Altus\Vario\" & Replace(cmb_uzivatel.Text, " ", "_"))

            poz_klic.Close()

        End If

        PripojeniMDWVario.Close()
        PripojeniMDWPark.Close()

        ' Receives the parent path, the source subkey name 11.0 and the per-user name. The
        ' per-user key is the one the Access profile values above refer to.
        ZkopirujKlicRegistru("Software\Altus\Vario", "11.0", Replace(cmb_uzivatel.Text, " ", "_"))

        poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Aplikace\", True)
        poz_klic.SetValue("Aktualni_uzivatel", cmb_uzivatel.Text)

        ' The password is stored only through PrekopejHeslo. An empty password stores an empty
        ' string.
        If txt_heslo.Text <> "" Then
            poz_klic.SetValue("SQL_login", PrekopejHeslo(txt_heslo.Text))
        Else
            poz_klic.SetValue("SQL_login", "")
        End If

        poz_klic.SetValue("Aktualni_firma", cmb_firma.Text)

        ExeStart = """" & CestaAccess & "\MSACCESS.EXE"" """ & CestaVario & "\" & cestaModulu & """ /wrkgrp """ & DatovaSlozka & "\Vario.mdw"" /user """ & cmb_uzivatel.Text & """ /pwd """ & txt_heslo.Text & """"

        ' Example arguments: "<app>\<module>" /wrkgrp "<data>\<workgroup>.mdw" /user "a b" /pwd
        ' "x" /profile a_b. Quoted values may contain spaces. The profile name is unquoted, so it
        ' uses the underscored form. The run-time checkbox only inserts /runtime.
        If chb_run_time.Checked = False Then
            Process.Start(CestaAccess & "\MSACCESS.EXE", """" & CestaVario & "\" & cestaModulu & """ /wrkgrp """ & DatovaSlozka & "\Vario.mdw"" /user """ & cmb_uzivatel.Text & """ /pwd """ & txt_heslo.Text & """ /profile " & Replace(cmb_uzivatel.Text, " ", "_"))
        Else
            Process.Start(CestaAccess & "\MSACCESS.EXE", """" & CestaVario & "\" & cestaModulu & """" & " /runtime /wrkgrp """ & DatovaSlozka & "\Vario.mdw"" /user """ & cmb_uzivatel.Text & """ /pwd """ & txt_heslo.Text & """ /profile " & Replace(cmb_uzivatel.Text, " ", "_"))

        End If

        poz_klic.Close()

        ' The launcher ends once Access has been started.
        Application.Exit()

        Exit Sub

Chyba:
        MsgBox(Err.Description)

    End Sub

    ''' <summary>
    ''' Rebuilds the Access add-in registration for this launch. Both add-in keys are emptied. The
    ''' five fixed menu entries are restored from Menu Add-Ins_ZALOHA and the StartUp add-in is
    ''' recreated. dk_StartUp.mda and park.mda are refreshed from the add-in bank folder when their
    ''' versions differ. Then each add-in assigned in Doplnky to this company, user and profile is
    ''' copied if needed and registered from its USysRegInfo table. Finally OverUdalostniDoplnky
    ''' reports event add-ins whose registered library path is wrong.
    ''' </summary>
    Private Sub ObnovDoplnky()

        On Error GoTo Chyba

        Dim podminkaAktualizace_uzivatel, poslednaAktualizacProVsechny, puvodni_verze_soubor As String
        Dim nova_verze_soubor As String
        Dim sql_prikaz As OleDb.OleDbCommand
        Dim objConnection As OleDb.OleDbConnection
        Dim poz_klic, poz_klic_menu, poz_klic_2 As Microsoft.Win32.RegistryKey
        Dim poz_klic_app As Microsoft.Win32.RegistryKey
        Dim dtr_sql_vystup, dtr_sql_vystup_app As OleDb.OleDbDataReader
        Dim i As Integer
        Dim info As DirectoryInfo
        Dim fileNames As FileInfo()
        Dim Fi As FileInfo
        Dim eof_referencename As Boolean
        Dim eof_filename As Boolean
        Dim eof_referencename_novy As Boolean
        Dim aplikace_udalostni As Boolean
        Dim podminkaAktualizace_uzivatel_boo As Boolean
        Dim MenuDoplnekZalozen As Boolean
        Dim VarioDoplnekZalozen As Boolean

        objConnection = New OleDb.OleDbConnection

        nova_verze_soubor = "0"

        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0", True)

        ' This delete runs under the Chyba handler. If Menu Add-Ins is missing it raises an error
        ' and the whole restore is skipped. The second delete ignores errors instead.
        poz_klic.DeleteSubKeyTree("Menu Add-Ins")

        poz_klic.CreateSubKey("Menu Add-Ins")

        poz_klic.Close()

        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0", True)

        On Error Resume Next

        poz_klic.DeleteSubKeyTree("Vario Add-Ins")

        On Error GoTo Chyba

        poz_klic.CreateSubKey("Vario Add-Ins")

        poz_klic.Close()

        poz_klic_menu = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins", True)

        ' These five menu entries are recreated on every launch, whatever the database rules say.
        ' Their values come from the backup made just before by ZazalohujDoplnky.
        poz_klic_menu.CreateSubKey("Správce databáze")
        poz_klic_menu.CreateSubKey("Správce doplňků")
        poz_klic_menu.CreateSubKey("Správce filtrů")
        poz_klic_menu.CreateSubKey("Správce licencí")
        poz_klic_menu.CreateSubKey("Správce sestav")

        poz_klic_menu.Close()

        On Error Resume Next

        lbl_aktualizace.Visible = True
        lbl_aktualizace.Text = "Obnovuji doplněk Správce databáze"

        poz_klic_app = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\Správce databáze", False)
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\Správce databáze", True)
        poz_klic.Flush()
        For i = 0 To poz_klic_app.ValueCount - 1
            poz_klic.SetValue(poz_klic_app.GetValueNames(i), poz_klic_app.GetValue(poz_klic_app.GetValueNames(i)))
        Next

        poz_klic.Close()
        poz_klic_app.Close()

        lbl_aktualizace.Text = "Obnovuji doplněk Správce doplňků"

        poz_klic_app = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\Správce doplňků", False)
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\Správce doplňků", True)

        For i = 0 To poz_klic_app.ValueCount - 1
            poz_klic.SetValue(poz_klic_app.GetValueNames(i), poz_klic_app.GetValue(poz_klic_app.GetValueNames(i)))
        Next

        poz_klic.Close()
        poz_klic_app.Close()

        lbl_aktualizace.Text = "Obnovuji doplněk Správce filtrů"

        poz_klic_app = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\Správce filtrů", False)
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\Správce filtrů", True)

        For i = 0 To poz_klic_app.ValueCount - 1
            poz_klic.SetValue(poz_klic_app.GetValueNames(i), poz_klic_app.GetValue(poz_klic_app.GetValueNames(i)))
        Next

        poz_klic.Close()
        poz_klic_app.Close()

        lbl_aktualizace.Text = "Obnovuji doplněk Správce licencí"

        poz_klic_app = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\Správce licencí", False)
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\Správce licencí", True)

        For i = 0 To poz_klic_app.ValueCount - 1
            poz_klic.SetValue(poz_klic_app.GetValueNames(i), poz_klic_app.GetValue(poz_klic_app.GetValueNames(i)))
        Next

        poz_klic.Close()
        poz_klic_app.Close()

        lbl_aktualizace.Text = "Obnovuji doplněk Správce sestav"

        poz_klic_app = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\Správce sestav", False)
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\Správce sestav", True)

        For i = 0 To poz_klic_app.ValueCount - 1
            poz_klic.SetValue(poz_klic_app.GetValueNames(i), poz_klic_app.GetValue(poz_klic_app.GetValueNames(i)))
        Next

        poz_klic.Close()
        poz_klic_app.Close()

        lbl_aktualizace.Text = "Obnovuji doplněk StartUp"
        ' With the test checkbox set, the method ends here. The StartUp add-in, the bank updates,
        ' the database-assigned add-ins and the event check are all skipped.
        If chb_bez_doplnku.Checked = True Then Exit Sub

        poz_klic_app = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\StartUp (P.A.R.K.)", False)
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins", True)

        poz_klic.CreateSubKey("StartUp (P.A.R.K.)")

        poz_klic.Close()

        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\StartUp (P.A.R.K.)", True)

        For i = 0 To poz_klic_app.ValueCount - 1
            poz_klic.SetValue(poz_klic_app.GetValueNames(i), poz_klic_app.GetValue(poz_klic_app.GetValueNames(i)))
        Next

        poz_klic.Close()
        poz_klic_app.Close()

        poz_klic_app = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins_ZALOHA\StartUp (P.A.R.K.)", False)
        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins", True)

        poz_klic.CreateSubKey("StartUp (P.A.R.K.)")

        poz_klic.Close()

        poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins\StartUp (P.A.R.K.)", True)

        ' The library path is set directly to dk_startup.mda in the application folder. It is not
        ' copied from the backup key.
        poz_klic.SetValue("Library", CestaVario & "\dk_startup.mda")

        poz_klic.Close()
        poz_klic_app.Close()

        On Error GoTo Chyba


        ' The bank folder comes from the Nastaveni row whose Text_dokladu is SlozkaDoplnky. If
        ' there are several rows the last one wins. If there are none, SlozkaDoplnku keeps its
        ' previous value.
        sql_prikaz = New OleDb.OleDbCommand("select [Text] from Nastaveni WHERE Text_dokladu LIKE 'SlozkaDoplnky'", PripojeniMDWPark)

        dtr_sql_vystup = sql_prikaz.ExecuteReader

        Do While dtr_sql_vystup.Read()

            SlozkaDoplnku = dtr_sql_vystup.Item(0)
        Loop
        dtr_sql_vystup.Close()

        info = New DirectoryInfo(SlozkaDoplnku)
        poz_klic_2 = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0", True)

        '///Zjistím, jestli se nemají aktualizovat všichni uživatelé nebo jen jeden

        poslednaAktualizacProVsechny = CStr(poz_klic_2.GetValue("ProvedAktualizaci", "00000000"))

        '///Zjistím si, jestli se má aktualizovat právě tento uživatel

        podminkaAktualizace_uzivatel = CStr(poz_klic_2.GetValue("Aktualizace_" & Replace(cmb_uzivatel.Text, " ", "_"), "00000000"))

        '///Ověřím, jestli mám aktualizovat

        If CDbl(podminkaAktualizace_uzivatel) < CDbl(poslednaAktualizacProVsechny) Then

            podminkaAktualizace_uzivatel_boo = True

        Else

            podminkaAktualizace_uzivatel_boo = False
        End If

        ' "neni" marks a version that could not be read. The installed copy's single-row Verze
        ' table gives the old version and the bank copy gives the new one. Example: installed 3
        ' and bank 4 means a copy. Bank file missing gives "0", which never copies.
        puvodni_verze_soubor = "neni"

        ' If opening the installed copy fails, execution jumps to dalsiCast1 inside this block, so
        ' the bank version is still read.
        On Error GoTo dalsiCast1

        If File.Exists(CestaVario & "\dk_StartUp.mda") = False Then

        Else
            '\\\načítám staré
            objConnection.Close()

            objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
             CestaVario & "\dk_StartUp.mda;Persist Security Info=False;Jet OLEDB:System database=" & _
             DatovaSlozkaDoplnek & "\park.mdw;"
            objConnection.Open()

            sql_prikaz = New OleDb.OleDbCommand("select verze from Verze", objConnection)

            On Error Resume Next

            dtr_sql_vystup_app = sql_prikaz.ExecuteReader


            i = 0

            Do While dtr_sql_vystup_app.Read()
                puvodni_verze_soubor = dtr_sql_vystup_app.Item(0)
                i = i + 1
                ' A Verze table with more than one row is treated as having no readable version.
                If i > 1 Then
                    puvodni_verze_soubor = "neni"
                    dtr_sql_vystup_app.Close()
                    objConnection.Close()
                    Exit Do    '//ochrana proti spuštění více db kvůli konci v IF
                End If
            Loop
            dtr_sql_vystup_app.Close()
            objConnection.Close()

dalsiCast1:
            If File.Exists(SlozkaDoplnku & "\dk_StartUp.mda") = True Then
                On Error Resume Next
                objConnection.Close()

                On Error GoTo dalsiCast1000


                objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
                 SlozkaDoplnku & "\dk_StartUp.mda;Persist Security Info=False;Jet OLEDB:System database=" & _
                 DatovaSlozkaDoplnek & "\park.mdw;"
                objConnection.Open()

                sql_prikaz = New OleDb.OleDbCommand("select verze from verze", objConnection)
                On Error Resume Next
                dtr_sql_vystup_app = sql_prikaz.ExecuteReader

                i = 0

                Do While dtr_sql_vystup_app.Read()
                    i = i + 1
                    nova_verze_soubor = dtr_sql_vystup_app.Item(0)
                    If i > 1 Then
                        nova_verze_soubor = "neni"
                        dtr_sql_vystup_app.Close()
                        objConnection.Close()
                        Exit Do    '//ochrana proti spuštění více db kvůli konci v IF
                    End If
                Loop
                dtr_sql_vystup_app.Close()
                objConnection.Close()
            Else
                nova_verze_soubor = "0"
            End If

        End If

dalsiCast1000:
        If nova_verze_soubor <> puvodni_verze_soubor And nova_verze_soubor <> "0" Then

            ' A copy needs both files to exist. A library missing from the application folder is
            ' therefore never installed by this step.
            If File.Exists(SlozkaDoplnku & "\dk_StartUp.mda") = True And File.Exists(CestaVario & "\dk_StartUp.mda") = True Then
                File.Copy(SlozkaDoplnku & "\dk_StartUp.mda", CestaVario & "\dk_StartUp.mda", True)

                ' Waits until both files report the same length before going on to open them.
                Do
                Loop Until FileLen(SlozkaDoplnku & "\dk_StartUp.mda") = FileLen(CestaVario & "\dk_StartUp.mda")
            End If


        End If

        puvodni_verze_soubor = "neni"

        On Error GoTo dalsiCast2

        If File.Exists(CestaVario & "\park.mda") = False Then

            ' With no installed park.mda the new version starts as "0neni". This matches neither
            ' "neni" nor "0", but the check at dalsiCast2001 still needs both files, so nothing is
            ' copied.
            nova_verze_soubor = "0" & "neni"

        Else

            '\\\načítám staré
            objConnection.Close()

            objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
             CestaVario & "\park.mda;Persist Security Info=False;Jet OLEDB:System database=" & _
             DatovaSlozkaDoplnek & "\park.mdw;"
            objConnection.Open()

            sql_prikaz = New OleDb.OleDbCommand("select verze from Verze", objConnection)

            On Error Resume Next

            dtr_sql_vystup_app = sql_prikaz.ExecuteReader

            i = 0

            Do While dtr_sql_vystup_app.Read()
                puvodni_verze_soubor = dtr_sql_vystup_app.Item(0)
                i = i + 1
                If i > 1 Then
                    puvodni_verze_soubor = "neni"
                    dtr_sql_vystup_app.Close()
                    objConnection.Close()
                    Exit Do    '//ochrana proti spuštění více db kvůli konci v IF
                End If
            Loop
            dtr_sql_vystup_app.Close()
            objConnection.Close()

dalsiCast2:
            If File.Exists(SlozkaDoplnku & "\park.mda") = True Then
                On Error Resume Next
                objConnection.Close()

                On Error GoTo dalsiCast2001

                objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
                 SlozkaDoplnku & "\park.mda;Persist Security Info=False;Jet OLEDB:System database=" & _
                 DatovaSlozkaDoplnek & "\park.mdw;"
                objConnection.Open()

                sql_prikaz = New OleDb.OleDbCommand("select verze from verze", objConnection)
                On Error Resume Next
                dtr_sql_vystup_app = sql_prikaz.ExecuteReader

                i = 0

                Do While dtr_sql_vystup_app.Read()
                    i = i + 1
                    nova_verze_soubor = dtr_sql_vystup_app.Item(0)
                    If i > 1 Then
                        nova_verze_soubor = "0" & "neni"
                        dtr_sql_vystup_app.Close()
                        objConnection.Close()
                        Exit Do    '//ochrana proti spuštění více db kvůli konci v IF
                    End If
                Loop
                dtr_sql_vystup_app.Close()
                objConnection.Close()
            Else
                nova_verze_soubor = "0"
            End If

        End If

dalsiCast2001:
        If nova_verze_soubor <> puvodni_verze_soubor And nova_verze_soubor <> "0" Then

            If File.Exists(SlozkaDoplnku & "\park.mda") = True And File.Exists(CestaVario & "\park.mda") = True Then
                File.Copy(SlozkaDoplnku & "\park.mda", CestaVario & "\park.mda", True)

                Do
                Loop Until FileLen(SlozkaDoplnku & "\park.mda") = FileLen(CestaVario & "\park.mda")
            End If


        End If

        ' Selects the add-ins assigned to this company, user and profile. For each column, either
        ' the exact value or the literal '<<vše>>' matches. Column 0 is the add-in name used for
        ' registry subkeys, and column 1 is its file name in the bank and application folders.
        sql_prikaz = New OleDb.OleDbCommand("select Doplnek, Soubor, Uzivatel, Firma, Profil from Doplnky WHERE (Firma LIKE ? OR Firma LIKE '<<vše>>') AND (Uzivatel LIKE ? OR Uzivatel LIKE '<<vše>>') AND (Profil LIKE ? OR Profil LIKE '<<vše>>')", PripojeniMDWPark)
        sql_prikaz.Parameters.AddWithValue("@Firma", cmb_firma.Text)
        sql_prikaz.Parameters.AddWithValue("@Uzivatel", cmb_uzivatel.Text)
        sql_prikaz.Parameters.AddWithValue("@Profil", cmb_profil.Text)

        dtr_sql_vystup = sql_prikaz.ExecuteReader()

        Do While dtr_sql_vystup.Read

            lbl_aktualizace.Text = "Obnovuji doplněk " & dtr_sql_vystup.Item("Doplnek")

            puvodni_verze_soubor = "neni"
            eof_referencename = False
            aplikace_udalostni = False

            ' In the installed copy's Verze table, column 0 is the version and column 1 sets
            ' eof_referencename. Read failures jump to dalsiCast3 and leave the version at "neni".
            On Error GoTo dalsiCast3

            If File.Exists(CestaVario & "\" & dtr_sql_vystup.Item(1)) = False Then

            Else

                '\\\načítám staré
                objConnection.Close()

                objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
                 CestaVario & "\" & dtr_sql_vystup.Item(1) & ";Persist Security Info=False;Jet OLEDB:System database=" & _
                 DatovaSlozkaDoplnek & "\park.mdw;"
                objConnection.Open()

                sql_prikaz = New OleDb.OleDbCommand("select * from Verze", objConnection)

                On Error Resume Next

                dtr_sql_vystup_app = sql_prikaz.ExecuteReader


                i = 0

                Do While dtr_sql_vystup_app.Read()

                    puvodni_verze_soubor = dtr_sql_vystup_app.Item(0)
                    eof_referencename = CBool(dtr_sql_vystup_app.Item(1))
                    eof_filename = CBool(dtr_sql_vystup_app.Item(2))
                    i = i + 1
                    If i > 1 Then
                        puvodni_verze_soubor = "neni"
                        dtr_sql_vystup_app.Close()

                        objConnection.Close()
                        GoTo dalsiCast3    '//ochrana proti spuštění více db kvůli konci v IF
                    End If

                Loop

                dtr_sql_vystup_app.Close()

                objConnection.Close()

            End If
dalsiCast3:

            nova_verze_soubor = "neni"
            On Error GoTo dalsiCast2000


            ' In the bank copy, column 0 is the version and column 2 sets aplikace_udalostni. Read
            ' failures jump to dalsiCast2000.
            If File.Exists(SlozkaDoplnku & "\" & dtr_sql_vystup.Item(1)) = True Then

                On Error Resume Next
                objConnection.Close()

                On Error GoTo dalsiCast2000


                objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
                 SlozkaDoplnku & "\" & dtr_sql_vystup.Item(1) & ";Persist Security Info=False;Jet OLEDB:System database=" & _
                 DatovaSlozkaDoplnek & "\park.mdw;"
                objConnection.Open()

                sql_prikaz = New OleDb.OleDbCommand("select * from verze", objConnection)

                On Error Resume Next
                dtr_sql_vystup_app = sql_prikaz.ExecuteReader

                i = 0

                Do While dtr_sql_vystup_app.Read()
                    i = i + 1
                    nova_verze_soubor = dtr_sql_vystup_app.Item(0)
                    eof_referencename_novy = CBool(dtr_sql_vystup_app.Item(1))
                    aplikace_udalostni = CBool(dtr_sql_vystup_app.Item(2))
                    If i > 1 Then
                        nova_verze_soubor = "neni"

                        dtr_sql_vystup_app.Close()
                        objConnection.Close()
                        GoTo dalsiCast2000    '//ochrana proti spuštění více db kvůli konci v IF
                    End If
                Loop
                dtr_sql_vystup_app.Close()
                objConnection.Close()
            End If

dalsiCast2000:

            ' An event add-in is always version-checked. For other add-ins, a true flag in the
            ' installed copy forces both versions to "0", so no version-driven copy happens.
            If aplikace_udalostni = True Then eof_referencename = False

            If eof_referencename = True Then
                nova_verze_soubor = "0"
                puvodni_verze_soubor = "0"
            End If

            ' A readable bank version is compared numerically with the installed one, and a
            ' missing installed version counts as 0. Example: bank 7, installed missing, so 7 <> 0
            ' and the file is copied.
            If nova_verze_soubor <> "neni" Then

                If puvodni_verze_soubor = "neni" Then

                    puvodni_verze_soubor = "0"

                End If

                If CLng(nova_verze_soubor) <> CLng(puvodni_verze_soubor) Then

                    File.Copy(SlozkaDoplnku & "\" & dtr_sql_vystup.Item(1), CestaVario & "\" & dtr_sql_vystup.Item(1), True)

                    Do Until FileLen(SlozkaDoplnku & "\" & dtr_sql_vystup.Item(1)) = FileLen(CestaVario & "\" & dtr_sql_vystup.Item(1))
                    Loop

                    fileNames = info.GetFiles()

                    ' Companion files are copied together with the library: every non-.mda file in
                    ' the bank whose name contains the library's base name, ignoring case. For
                    ' "abc.mda", the file "abc_help.chm" is copied too.
                    For Each Fi In fileNames
                        If Path.GetExtension(Fi.Name) <> ".mda" Then
                            If InStr(Fi.Name, Path.GetFileNameWithoutExtension(dtr_sql_vystup.Item(1)), CompareMethod.Text) > 0 Then

                                objConnection.Close()

                                File.Copy(SlozkaDoplnku & "\" & Fi.Name, CestaVario & "\" & Fi.Name, True)

                            End If
                        End If

                    Next


                End If
            Else
                ' With no readable bank version, the bank file is copied only if it is not yet
                ' installed. An existing copy is never overwritten.
                If File.Exists(SlozkaDoplnku & "\" & dtr_sql_vystup.Item(1)) = True And File.Exists(CestaVario & "\" & dtr_sql_vystup.Item(1)) = False Then

                    File.Copy(SlozkaDoplnku & "\" & dtr_sql_vystup.Item(1), CestaVario & "\" & dtr_sql_vystup.Item(1), True)

                    Do
                    Loop Until FileLen(SlozkaDoplnku & "\" & dtr_sql_vystup.Item(1)) = FileLen(CestaVario & "\" & dtr_sql_vystup.Item(1))
                End If

            End If

            On Error Resume Next

            ' Registration reads USysRegInfo from the installed copy, ordered by Type. The subkey
            ' is always named after the add-in, not the path in the table. Every entry is written
            ' to both the live key and its _ZALOHA twin, so the next ZazalohujDoplnky and
            ' ObnovDoplnky cycle keeps it.
            If File.Exists(CestaVario & "\" & dtr_sql_vystup.Item(1)) = True Then

                objConnection.Close()

                objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
                 CestaVario & "\" & dtr_sql_vystup.Item(1) & ";Persist Security Info=False;Jet OLEDB:System database=" & _
                 DatovaSlozkaDoplnek & "\park.mdw;"
                objConnection.Open()

                sql_prikaz = New OleDb.OleDbCommand("select * from USysRegInfo ORDER BY Type ASC", objConnection)

                dtr_sql_vystup_app = sql_prikaz.ExecuteReader

                MenuDoplnekZalozen = False
                VarioDoplnekZalozen = False

                i = 0

                Do While dtr_sql_vystup_app.Read()
                    i = i + 1
                    If InStr(dtr_sql_vystup_app.Item(0), "Menu Add-Ins", vbBinaryCompare) > 0 Then

                        If MenuDoplnekZalozen = False Then

                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins", True)
                            poz_klic.CreateSubKey(dtr_sql_vystup.Item(0))
                            poz_klic.Close()
                            MenuDoplnekZalozen = True

                            '//zaloha registru

                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA", True)
                            poz_klic.CreateSubKey(dtr_sql_vystup.Item(0))
                            poz_klic.Close()
                        End If
                        ' Only Type 1 rows carry values. The "|ACCDIR" token becomes the
                        ' application folder, so "|ACCDIR\abc.mda" becomes "<app>\abc.mda".
                        If dtr_sql_vystup_app.Item(1) = 1 Then
                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\" & dtr_sql_vystup.Item(0), True)

                            poz_klic.SetValue(CStr(dtr_sql_vystup_app.Item(2)), Replace(dtr_sql_vystup_app.Item(3), "|ACCDIR", CestaVario))

                            poz_klic.Close()

                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\" & dtr_sql_vystup.Item(0), True)

                            poz_klic.SetValue(CStr(dtr_sql_vystup_app.Item(2)), Replace(dtr_sql_vystup_app.Item(3), "|ACCDIR", CestaVario))

                            poz_klic.Close()

                        End If
                    End If

                    ' For library add-ins only the Library value is written, pointing at the
                    ' installed file. The first matching row also creates the subkeys.
                    If InStr(dtr_sql_vystup_app.Item(0), "Vario Add-Ins", vbBinaryCompare) > 0 Then

                        If VarioDoplnekZalozen = False Then

                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins", True)
                            poz_klic.CreateSubKey(dtr_sql_vystup.Item(0))
                            poz_klic.Close()

                            VarioDoplnekZalozen = True
                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins\" & dtr_sql_vystup.Item(0), True)
                            poz_klic.SetValue("Library", CestaVario & "\" & dtr_sql_vystup.Item(1))

                            poz_klic.Close()

                            '// kopie v záloze

                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins_ZALOHA", True)
                            poz_klic.CreateSubKey(dtr_sql_vystup.Item(0))
                            poz_klic.Close()

                            VarioDoplnekZalozen = True

                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins_ZALOHA\" & dtr_sql_vystup.Item(0), True)
                            poz_klic.SetValue("Library", CestaVario & "\" & dtr_sql_vystup.Item(1))

                            poz_klic.Close()

                        Else
                            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins\" & dtr_sql_vystup.Item(0), True)
                            poz_klic.SetValue("Library", CestaVario & "\" & dtr_sql_vystup.Item(1))

                            poz_klic.Close()
                        End If

                    End If


                Loop
                dtr_sql_vystup_app.Close()

            Else

                ' Reached when the file is still absent from the application folder after the copy
                ' steps. A null file name gets its own message.
                If IsDBNull(dtr_sql_vystup.Item(1)) Then
                    MsgBox("Pro doplněk " & dtr_sql_vystup.Item(0) & " není v datech StartUp doplňku definován soubor.", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("Ani v bance doplňků, ani v adresáři Varia jsem nenalezl jsem soubor doplňku " & dtr_sql_vystup.Item(0) & " (" & dtr_sql_vystup.Item(1) & ") - doplněk nebude nainstalován.", MsgBoxStyle.Critical)
                End If

            End If
        Loop

        ' pomString is shared form state, also used by Button1_Click to carry the profile name
        ' across the dialog.
        pomString = OverUdalostniDoplnky()

        If pomString <> "" Then
            MsgBox("Následující událostní doplňky, které mají být používány, nelze instalovat: " & pomString)
        End If

        objConnection.Close()

        objConnection.Close()

        dtr_sql_vystup.Close()

        Exit Sub

Chyba:
        MsgBox("ObnovDoplnky" & vbCrLf & Err.Description)

    End Sub

    ''' <summary>
    ''' Copies each subkey of Menu Add-Ins, with its values, into Menu Add-Ins_ZALOHA, creating the
    ''' backup key when needed. Entries are added or overwritten but never removed. Unlike
    ''' ZazalohujModuly it does not check PravoZapisuDoRegistru, so without HKLM write rights the
    ''' error handler reports the failure.
    ''' </summary>
    Private Sub ZazalohujDoplnky()

        On Error GoTo Chyba

        Dim poz_klic As Microsoft.Win32.RegistryKey
        Dim poz_klic_zaloha, poz_klic_menu As Microsoft.Win32.RegistryKey
        Dim i, j, pocetPodklicu As Integer
        Dim poz_vario As Microsoft.Win32.RegistryKey
        Dim ZalohaExistuje As Boolean


        poz_klic_menu = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins", False)
        poz_vario = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0", True)

        pocetPodklicu = poz_vario.SubKeyCount

        ZalohaExistuje = False

        For i = 0 To pocetPodklicu - 1

            If poz_vario.GetSubKeyNames(i) = "Menu Add-Ins_ZALOHA" Then
                ZalohaExistuje = True
            End If
        Next

        If ZalohaExistuje = True Then

        Else
            poz_vario.CreateSubKey("Menu Add-Ins_ZALOHA")
        End If

        poz_vario.Close()
        poz_klic_zaloha = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA", True)

        pocetPodklicu = poz_klic_menu.SubKeyCount

        For i = 0 To pocetPodklicu - 1

            poz_klic_zaloha = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA", True)

            poz_klic_zaloha.CreateSubKey(poz_klic_menu.GetSubKeyNames(i))

            poz_klic_zaloha.Close()

            poz_klic_zaloha = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins_ZALOHA\" & poz_klic_menu.GetSubKeyNames(i), True)

            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Menu Add-Ins\" & poz_klic_menu.GetSubKeyNames(i), False)

            For j = 0 To poz_klic.ValueCount - 1

                poz_klic_zaloha.SetValue(poz_klic.GetValueNames(j), poz_klic.GetValue(poz_klic.GetValueNames(j)))

            Next

            poz_klic.Close()

            poz_klic_zaloha.Close()

        Next

        poz_klic_menu.Close()


        Exit Sub

Chyba:
        MsgBox("ZazalohujDoplnky" & vbCrLf & Err.Description)

    End Sub

    ''' <summary>
    ''' Saves the module and profile to HKCU. NaplnModulyUzivatele and NaplnProfils read them back
    ''' on the next start.
    ''' </summary>
    Private Sub UlozProfilModul()

        Dim poz_klic As Microsoft.Win32.RegistryKey

        poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Moduly", True)
        poz_klic.SetValue("Aktualni_modul", cmb_modul.Text)
        poz_klic.Close()

        poz_klic = Registry.CurrentUser.OpenSubKey("Software\Altus\Vario\11.0\Profily", True)
        poz_klic.SetValue("Aktualni_profil", cmb_profil.Text)
        poz_klic.Close()

    End Sub

    ''' <summary>
    ''' Rebuilds the live Moduly key so that it holds only the backed-up modules that appear in
    ''' cmb_modul, with their values copied from the backup. Example: backup A, B, C with A and C
    ''' offered gives a Moduly key holding A and C. Registry key names ignore case, so
    ''' "Moduly_zaloha" is the same key as Moduly_ZALOHA.
    ''' </summary>
    Private Sub NaplnMudulyVRegistrech()
        Dim poz_k_start As Microsoft.Win32.RegistryKey
        Dim i As Integer
        Dim pocetModulu As Integer
        Dim klicPrenosu As Microsoft.Win32.RegistryKey
        Dim poz_klic_modul As Microsoft.Win32.RegistryKey
        Dim ModulVNabidce As Boolean
        Dim j As Integer


        poz_k_start = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly_zaloha", False)
        pocetModulu = poz_k_start.SubKeyCount

        poz_klic_modul = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0", True)

        ' Errors here propagate to btn_start_Click, whose Resume Next continues after this call. A
        ' failure midway leaves Moduly only partly rebuilt.
        poz_klic_modul.DeleteSubKeyTree("Moduly")

        poz_klic_modul.CreateSubKey("Moduly")
        poz_klic_modul.Close()

        poz_klic_modul = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly", True)

        For i = 0 To pocetModulu - 1

            ModulVNabidce = False

            For j = 0 To cmb_modul.Items.Count - 1

                If cmb_modul.Items.Item(j) = poz_k_start.GetSubKeyNames(i) Then

                    ModulVNabidce = True

                End If

            Next

            If ModulVNabidce = True Then

                poz_klic_modul.CreateSubKey(poz_k_start.GetSubKeyNames(i))

                klicPrenosu = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly_Zaloha\" & poz_k_start.GetSubKeyNames(i), True)

                Dim klicPuvodni As Microsoft.Win32.RegistryKey

                klicPuvodni = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Moduly\" & poz_k_start.GetSubKeyNames(i), True)

                For j = 0 To klicPrenosu.ValueCount - 1

                    klicPuvodni.SetValue(klicPrenosu.GetValueNames(j), klicPrenosu.GetValue(klicPrenosu.GetValueNames(j)))
                Next

                klicPrenosu.Close()
                klicPuvodni.Close()

            End If

        Next

        poz_klic_modul.Close()

        poz_k_start.Close()

    End Sub

    ''' <summary>
    ''' Leaves without launching and without changing any registry state.
    ''' </summary>
    Private Sub btn_konec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_konec.Click

        PripojeniMDWPark.Close()

        Application.Exit()

    End Sub

    ''' <summary>
    ''' The profile dialog may change the profile keys. The list is reloaded and the previous text
    ''' put back so the selection survives.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        pomString = cmb_profil.Text
        Profily.ShowDialog()
        NaplnProfily()

        cmb_profil.Text = pomString


    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        On Error GoTo Chyba

        ' Hands a web address to explorer. Any failure is shown in a message box.
        Process.Start("explorer", "http://www.vendor.example/index.php")

        Exit Sub

Chyba:

        MsgBox(Err.Description)

    End Sub


    Private Sub PictureBox1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseLeave

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Shows a hand cursor over the picture. MouseLeave resets it to the default.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove

        Cursor.Current = Cursors.Hand

    End Sub

    ''' <summary>
    ''' Opens the .mda library in the application folder with the main workgroup file and the typed
    ''' credentials. It returns True when Spustene_moduly has a row for the selected module with a
    ''' nonzero Bezi. Any error, including a failed login, yields False.
    ''' </summary>
    Private Function OverSpustenyModul() As Boolean

        On Error GoTo Chyba

        Dim objConnection As OleDb.OleDbConnection
        Dim selectCommand As OleDb.OleDbCommand
        Dim selectDataReader As OleDb.OleDbDataReader

        objConnection = New OleDb.OleDbConnection

        OverSpustenyModul = False

        objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source= " & _
        CestaVario & "\Vario.mda;Persist Security Info=False;Jet OLEDB:System database=" & _
        DatovaSlozka & "\Vario.mdw;User Id=" & cmb_uzivatel.Text & _
        ";Password=" & txt_heslo.Text & ";"
        objConnection.Open()

        selectCommand = New OleDb.OleDbCommand("SELECT * FROM Spustene_moduly WHERE Modul LIKE ? AND Bezi <> 0", objConnection)
        selectCommand.Parameters.AddWithValue("@Modul", cmb_modul.Text)

        selectDataReader = selectCommand.ExecuteReader()


        Do While selectDataReader.Read()
            OverSpustenyModul = True
        Loop
        selectDataReader.Close()
        objConnection.Close()

        Exit Function

Chyba:

        OverSpustenyModul = False

        objConnection.Close()

    End Function

    Private Function OverUdalostniDoplnky() As String

        Dim objConnection As OleDb.OleDbConnection
        Dim selectCommand As OleDb.OleDbCommand
        Dim selectDataReader As OleDb.OleDbDataReader
        Dim poz_klic As Microsoft.Win32.RegistryKey

        objConnection = New OleDb.OleDbConnection

        OverUdalostniDoplnky = ""

        selectCommand = New OleDb.OleDbCommand("select Doplnek, Soubor from Doplnky WHERE (Firma LIKE ? OR Firma = '<<vše>>') AND (Uzivatel LIKE ? OR Uzivatel = '<<vše>>') AND (Profil LIKE ? OR Profil = '<<vše>>') AND Udalostni <> 0", PripojeniMDWPark)
        selectCommand.Parameters.AddWithValue("@Firma", cmb_firma.Text)
        selectCommand.Parameters.AddWithValue("@Uzivatel", cmb_uzivatel.Text)
        selectCommand.Parameters.AddWithValue("@Profil", cmb_profil.Text)

        selectDataReader = selectCommand.ExecuteReader()


        Do While selectDataReader.Read()

            poz_klic = Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Vario Add-Ins\" & selectDataReader.Item(0), False)

            ' Once set, Resume Next stays active for the rest of the loop, so a missing add-in key
            ' does not stop the scan.
            On Error Resume Next

            If poz_klic.GetValue("Library") <> (CestaVario & "\" & selectDataReader.Item(1)) Then

                OverUdalostniDoplnky = OverUdalostniDoplnky & selectDataReader.Item(0) & "; "


            End If
            poz_klic.Close()
        Loop
        selectDataReader.Close()

    End Function


End Class
