Imports Microsoft.Win32
Imports Mono.Data.Sqlite

''' <summary>
''' What the tests share: a fresh sample workstation for each test, the launcher's window as the
''' program opens it, and the message boxes that it shows, answered and kept in Zpravy.
''' </summary>
Public MustInherit Class Pomocnik

    Protected Shared ReadOnly Slozka As String = IO.Path.Combine(IO.Path.GetTempPath(), "vario_testy")
    Protected Shared ReadOnly Data As String = IO.Path.Combine(Slozka, "Data")
    Protected Shared ReadOnly Aplikace As String = IO.Path.Combine(Slozka, "Vario")
    Protected Shared ReadOnly StartUpData As String = IO.Path.Combine(Data, "data_doplnku", "dk_StartUp_data.mdb")
    Protected Const Vario11 As String = "Software\Altus\Vario\11.0"

    Protected Zpravy As New List(Of String)
    ''' <summary>The answer given to the next message boxes.</summary>
    Protected Odpoved As DialogResult = DialogResult.Yes
    ''' <summary>Run once on the next modal window that is not a message box.</summary>
    Protected PriDialogu As Action(Of Form)
    Protected Okno As Form1
    Private WithEvents Casovac As Timer

    <SetUp> Public Sub PripravUkazku()
        Zpravy.Clear()
        Odpoved = DialogResult.Yes
        NactiRegistrZDisku()
        Ukazka.Ukazka.Priprav(Slozka)
        Casovac = New Timer With {.Interval = 20}
        Casovac.Start()
    End Sub

    <TearDown> Public Sub Uklid()
        Casovac.Dispose()
        For Each okno As Form In Application.OpenForms.Cast(Of Form).ToArray()
            okno.Dispose()
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Mono keeps one handler for each spelling of a key's path (doubled or trailing backslashes)
    ''' and never reloads it: all are written out and dropped, and the next read comes from disk.
    ''' </summary>
    Protected Shared Sub NactiRegistrZDisku()
        Dim obsluhy As Type = GetType(RegistryKey).Assembly.GetType("Microsoft.Win32.KeyHandler")
        Dim podleSlozky As Hashtable = obsluhy.GetField("dir_to_handler", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        For Each obsluha As Object In podleSlozky.Values
            obsluhy.GetMethod("Flush").Invoke(obsluha, Nothing)
        Next
        podleSlozky.Clear()
        CType(obsluhy.GetField("key_to_handler", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), Hashtable).Clear()
    End Sub

    Private Sub Casovac_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Casovac.Tick
        For Each okno As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If okno.GetType().Name = "MessageBoxForm" Then
                Zpravy.Add(CStr(okno.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(okno)))
                okno.DialogResult = Odpoved
            ElseIf okno.Modal AndAlso PriDialogu IsNot Nothing Then
                Dim akce As Action(Of Form) = PriDialogu
                PriDialogu = Nothing
                akce(okno)
            End If
        Next
    End Sub

    ''' <summary>Opens the launcher as the program does, through its default instance.</summary>
    Protected Function Otevri() As Form1
        Okno = Global.Vario_start.My.MyProject.Forms.Form1
        Okno.Show()
        Application.DoEvents()
        Return Okno
    End Function

    Protected Shared Function Polozky(ByVal seznam As ComboBox) As String()
        Return seznam.Items.Cast(Of Object).Select(Function(polozka) CStr(polozka)).ToArray()
    End Function

    Protected Shared Function Sql(ByVal soubor As String, ByVal prikaz As String) As Object
        Using spojeni As New SqliteConnection("Data Source=" & soubor), dotaz As SqliteCommand = spojeni.CreateCommand()
            spojeni.Open()
            dotaz.CommandText = prikaz
            Return dotaz.ExecuteScalar()
        End Using
    End Function

    Protected Shared Function Hodnota(ByVal klic As RegistryKey, ByVal cesta As String, ByVal nazev As String) As Object
        NactiRegistrZDisku()
        Using otevreny As RegistryKey = klic.OpenSubKey(cesta)
            Return If(otevreny Is Nothing, Nothing, otevreny.GetValue(nazev))
        End Using
    End Function

    Protected Shared Sub Nastav(ByVal klic As RegistryKey, ByVal cesta As String, ByVal nazev As String, ByVal obsah As String)
        Using otevreny As RegistryKey = klic.CreateSubKey(cesta)
            otevreny.SetValue(nazev, obsah)
        End Using
    End Sub

End Class
