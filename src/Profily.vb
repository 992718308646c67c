' Lists the data profiles kept as subkeys of one fixed registry key under HKLM, and lets the user
' edit, rename, delete or create them. Choosing a list entry copies its name and its Slozka_Dat
' path into the two text boxes. Each button then writes from those boxes, not from the list, so
' what the user typed after selecting is what gets saved. Every button handler ends by clearing
' both boxes and calling NaplnProfily, so the list always reflects the registry again. The shared
' verejne.pomString is updated when the profile it names is renamed or deleted.
Option Explicit On

Imports Microsoft.Win32.Registry
Imports Microsoft.Win32.RegistryHive

Public Class Profily

    Private Sub Profily_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        NaplnProfily()
    End Sub

    ''' <summary>
    ''' Rebuilds the list from nothing, adding one entry per subkey name of the profile key in the
    ''' order GetSubKeyNames returns them; the key is opened read-only.
    ''' </summary>
    Private Sub NaplnProfily()
        lsb_profily.Items.Clear()
        Dim OtevriRegistry As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily", False)

        For i As Integer = 0 To OtevriRegistry.GetSubKeyNames.Length - 1
            lsb_profily.Items.Add(OtevriRegistry.GetSubKeyNames(i))
        Next
        OtevriRegistry.Close()
    End Sub

    ''' <summary>
    ''' The path box is only assigned when the selected subkey has a Slozka_Dat value, otherwise it
    ''' keeps its previous text; the name box is set to the selection so btn_opravit sees the two as
    ''' equal until the user edits the name.
    ''' </summary>
    Private Sub lsb_profily_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsb_profily.SelectedIndexChanged
        Dim OtevriRegistr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily\" & lsb_profily.Text, False)
        For i As Integer = 0 To OtevriRegistr.ValueCount - 1
            If OtevriRegistr.GetValueNames(i) = "Slozka_Dat" Then
                txt_cestaprofilu.Text = CStr(OtevriRegistr.GetValue("Slozka_Dat"))
            End If
        Next
        OtevriRegistr.Close()
        txt_nazevprofilu.Text = lsb_profily.Text
    End Sub

    ''' <summary>
    ''' If the name is unchanged, the path is updated in place. If the name changed, a new key is
    ''' built and then the old one is removed. An empty name, or the name of another listed profile in
    ''' any case, is refused with a message.
    ''' </summary>
    Private Sub btn_opravit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_opravit.Click
        If txt_nazevprofilu.Text = "" Then
            MsgBox("Je mi líto, ale nemáte zadaný název profilu.", MsgBoxStyle.Exclamation)
        ElseIf txt_nazevprofilu.Text = lsb_profily.Text Then

            Dim OtevriRegistr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily\" & lsb_profily.Text, True)
            OtevriRegistr.SetValue("Slozka_Dat", txt_cestaprofilu.Text)
            OtevriRegistr.Close()

        ElseIf lsb_profily.FindStringExact(txt_nazevprofilu.Text) >= 0 Then
            MsgBox("Profil s tímto názvem již existuje, nelze na něj přejmenovat.", MsgBoxStyle.Exclamation)
        Else
            ' pomString is moved to the new name before the keys change, so it keeps pointing at
            ' the same profile.
            If lsb_profily.Text = verejne.pomString Then verejne.pomString = txt_nazevprofilu.Text
            Dim OtevriRegistr As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily", True)
            ' The new subkey is created and given its path before the old tree is deleted; only
            ' Slozka_Dat is written to it, so no other value of the old subkey is carried over.
            OtevriRegistr.CreateSubKey(txt_nazevprofilu.Text).Close()
            OtevriRegistr.Close()

            OtevriRegistr = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily\" & txt_nazevprofilu.Text, True)
            OtevriRegistr.SetValue("Slozka_Dat", txt_cestaprofilu.Text)
            OtevriRegistr.Close()

            OtevriRegistr = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily", True)
            ' With nothing selected the list text is empty, the delete is skipped and the action
            ' only creates the new profile.
            If lsb_profily.Text <> "" Then OtevriRegistr.DeleteSubKeyTree(lsb_profily.Text)
            OtevriRegistr.Close()
        End If
        ' Clearing and reloading run after every branch, including the refused ones.
        txt_cestaprofilu.Text = ""
        txt_nazevprofilu.Text = ""
        NaplnProfily()
    End Sub

    ''' <summary>
    ''' Deletes only when the name box still equals a non-empty selection; otherwise it just clears
    ''' the boxes and reloads.
    ''' </summary>
    Private Sub btn_smazat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_smazat.Click
        If txt_nazevprofilu.Text = lsb_profily.Text AndAlso lsb_profily.Text <> "" Then
            If lsb_profily.Text = verejne.pomString Then verejne.pomString = ""
            Dim OtevriRegistry As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily", True)
            OtevriRegistry.DeleteSubKeyTree(lsb_profily.Text)
            OtevriRegistry.Close()
        End If
        txt_cestaprofilu.Text = ""
        txt_nazevprofilu.Text = ""
        NaplnProfily()

    End Sub

    ''' <summary>
    ''' Creates a profile after confirmation, if no existing name matches regardless of case and the
    ''' chosen folder holds the expected file: "C:\Data" is checked as "C:\Data\vario.mdw".
    ''' </summary>
    Private Sub btn_novy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_novy.Click
        If txt_nazevprofilu.Text = "" Then
            MsgBox("Je mi líto, ale nemáte zadaný název profilu.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Dim vysledek As Integer = MsgBox("Opravdu chcete založit nový profil podle vyplněných hodnot?", MsgBoxStyle.YesNo)
        If vysledek = MsgBoxResult.Yes Then
            Dim OtevriRegistr As Microsoft.Win32.RegistryKey
            If ExistujeProfil() Then
                MsgBox("Profil s tím to názvem již existuje, nelze jej založit.", MsgBoxStyle.Exclamation)
            Else
                If System.IO.File.Exists(txt_cestaprofilu.Text & "\vario.mdw") Then
                    OtevriRegistr = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily", True)
                    OtevriRegistr.CreateSubKey(txt_nazevprofilu.Text).Close()
                    OtevriRegistr.Close()

                    OtevriRegistr = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily\" & txt_nazevprofilu.Text, True)
                    OtevriRegistr.SetValue("Slozka_Dat", txt_cestaprofilu.Text)
                    OtevriRegistr.Close()
                Else
                    MsgBox("Je mi líto, ale tato složka není složkou Varia.", MsgBoxStyle.Exclamation)
                End If
            End If
        End If
        txt_cestaprofilu.Text = ""
        txt_nazevprofilu.Text = ""
        NaplnProfily()

    End Sub

    ''' <summary>
    ''' Compares names with StrComp in text mode, so "alfa" matches an existing "Alfa". It also
    ''' empties the list as a side effect, which is why btn_novy reloads it afterwards.
    ''' </summary>
    Private Function ExistujeProfil() As Boolean
        ExistujeProfil = False
        lsb_profily.Items.Clear()
        Dim OtevriRegistry As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario\11.0\Profily", False)

        For i As Integer = 0 To OtevriRegistry.GetSubKeyNames.Length - 1
            If StrComp(OtevriRegistry.GetSubKeyNames(i), txt_nazevprofilu.Text, CompareMethod.Text) = 0 Then
                ExistujeProfil = True
            End If
        Next
        OtevriRegistry.Close()
    End Function

    Private Sub btn_upravcestu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_upravcestu.Click
        ' SelectedPath is preset from the box and read back whatever ShowDialog returns, since its
        ' result is not checked.
        Rozbal_slozku.SelectedPath = txt_cestaprofilu.Text
        Rozbal_slozku.ShowDialog()
        txt_cestaprofilu.Text = Rozbal_slozku.SelectedPath
    End Sub
End Class
