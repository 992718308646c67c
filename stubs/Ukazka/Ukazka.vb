' Makes the sample workstation: the registry keys of registr.txt (HKLM under MONO_REGISTRY_PATH,
' HKCU under HOME) and the files of soubory/ in the given folder, each "x.sql" run into an SQLite
' database "x", and MSACCESS.EXE's stand-in (Zaznam.exe) in its Office11 folder.
Imports Microsoft.Win32
Imports Mono.Data.Sqlite

Public Module Ukazka

    Sub Main(ByVal argumenty() As String)
        Priprav(argumenty(0))
    End Sub

    Public Sub Priprav(ByVal slozka As String)
        slozka = IO.Path.GetFullPath(slozka)
        Dim vedle As String = IO.Path.GetDirectoryName(GetType(Ukazka).Assembly.Location)
        Dim klic As RegistryKey = Nothing
        For Each radek As String In IO.File.ReadAllLines(IO.Path.Combine(vedle, "registr.txt"))
            radek = radek.Replace("%UKAZKA%", slozka)
            If radek.StartsWith("[-") Then
                Dim cesta() As String = radek.Trim("["c, "-"c, "]"c).Split(New Char() {"\"c}, 2)
                Hnizdo(cesta(0)).DeleteSubKeyTree(cesta(1), False)
            ElseIf radek.StartsWith("[") Then
                Dim cesta() As String = radek.Trim("["c, "]"c).Split(New Char() {"\"c}, 2)
                If klic IsNot Nothing Then klic.Close()
                klic = Hnizdo(cesta(0)).CreateSubKey(cesta(1))
            ElseIf radek.StartsWith("""") Then
                Dim hodnota() As String = radek.Split(New String() {"""="""}, 2, StringSplitOptions.None)
                klic.SetValue(hodnota(0).Substring(1), hodnota(1).Substring(0, hodnota(1).Length - 1))
            End If
        Next
        klic.Close()
        If IO.Directory.Exists(slozka) Then IO.Directory.Delete(slozka, True)
        Dim zdroj As String = IO.Path.Combine(vedle, "soubory")
        For Each soubor As String In IO.Directory.GetFiles(zdroj, "*", IO.SearchOption.AllDirectories)
            Dim cil As String = slozka & soubor.Substring(zdroj.Length)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(cil))
            If cil.EndsWith(".sql") Then
                Using spojeni As New SqliteConnection("Data Source=" & cil.Substring(0, cil.Length - 4)), prikaz As SqliteCommand = spojeni.CreateCommand()
                    spojeni.Open()
                    prikaz.CommandText = IO.File.ReadAllText(soubor).Replace("%UKAZKA%", slozka)
                    prikaz.ExecuteNonQuery()
                End Using
            Else
                IO.File.Copy(soubor, cil)
            End If
        Next
        IO.Directory.CreateDirectory(IO.Path.Combine(slozka, "Office11"))
        IO.File.Copy(IO.Path.Combine(vedle, "Zaznam.exe"), IO.Path.Combine(slozka, "Office11", "MSACCESS.EXE"))
    End Sub

    Private Function Hnizdo(ByVal nazev As String) As RegistryKey
        Return If(nazev = "HKEY_CURRENT_USER", Registry.CurrentUser, Registry.LocalMachine)
    End Function

End Module
