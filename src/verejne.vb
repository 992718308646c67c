' Shared, app-wide state lives here: two OLE DB connections, rights flags, folder paths, pomString
' and version numbers. The module also holds registry and version helpers. One probes write access
' under HKLM, and another blanks three login values under HKCU, creating their key if needed. One
' checks whether a parent key has a named child. The copy helpers duplicate a key tree value by
' value with each value's kind kept, and renaming is that copy followed by deleting the source.
' CopyKey and RenameSubKey take a parent key the caller opened writable and must close. Version
' and Display read the file version info of the running assembly.
Option Explicit On
Imports System.Data
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry
Imports Microsoft.Win32.RegistryHive
Imports Microsoft.Win32.RegistryValueKind
Imports System.Runtime.InteropServices

Module verejne

    ''' <summary>
    ''' Both connections are created unopened when the module first loads, and no connection string
    ''' is given here.
    ''' </summary>
    Public PripojeniMDWPark As New OleDbConnection
    Public PripojeniMDWVario As New OleDbConnection

    Public PravoZapisuDoRegistru As Boolean
    Public PovolovatFirmy, PovolovatModuly As Boolean 'nezapomenout i na dbo_PAR_Firma. Povolovat

    Public DatovaSlozka, CestaVario, CestaAccess, DatovaSlozkaDoplnek, SlozkaDoplnku As String
    Public pomString As String
    Public PosledniUzivatel As String
    Public ParametrStop As String 'pokud tam je "stop", tak se nicim neaktualizuje dalsi datova slozka

    Private Const HKEY_LOCAL_MACHINE As Integer = -2147483646
    Private Const HKEY_CURRENT_USER As Integer = 134217728

    Public Declare Ansi Function SHCopyKey Lib "shlwapi" Alias "SHCopyKeyA" (ByVal hkeySrc As Long, ByVal szSrcSubKey As String, ByVal hkeyDest As Long, ByVal fReserved As Long) As Long

    ''' <summary>
    ''' Walks the input left to right, lowering each character code by one and prepending it, so the
    ''' result is reversed: "bcd" gives "a", then "ba", then "cba".
    ''' </summary>
    Public Function PrekopejHeslo(ByVal PuvodniHeslo As String) As String

        Dim JeSTR, NovaString As String
        Dim KdeJsem As Integer
        NovaString = ""
        JeSTR = Len(PuvodniHeslo)
        For KdeJsem = 1 To JeSTR
            NovaString = Chr(Asc(Mid(PuvodniHeslo, KdeJsem, 1)) - 1) & NovaString
        Next

        PrekopejHeslo = NovaString

    End Function

    ''' <summary>
    ''' Returns "neni_Vario" when the base key is missing, "ma" when a temporary subkey can be
    ''' created and deleted, and "nema" when any step raises an error, including opening the key for
    ''' writing; Konec closes the key if it was opened.
    ''' </summary>
    Public Function PravoZapisuRegistry() As String

        On Error GoTo Konec

        Dim regTestKey As Microsoft.Win32.RegistryKey
        regTestKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Altus\Vario", True)
        If regTestKey Is Nothing Then Return "neni_Vario"
        regTestKey.CreateSubKey("PARK_testovaci").Close() 'zkousim, jestli mám do registru zapisovat
        regTestKey.DeleteSubKey("PARK_testovaci") 'pokud mam tak muzu
        regTestKey.Close()
        Return "ma"
Konec:
        If regTestKey IsNot Nothing Then regTestKey.Close()
        Return "nema"
    End Function

    ''' <summary>
    ''' Both branches leave the key open for writing and set ServerName, UserName and Remember to
    ''' empty strings, then close it once at the end.
    ''' </summary>
    Public Sub delete_login_param()
        Dim soft As RegistryKey
        soft = Registry.CurrentUser.OpenSubKey("Software\Zalvivo\Oblania", True)

        If soft Is Nothing Then ' nemas klice pro existenci konfiguraci server-logon
            soft = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
            If soft IsNot Nothing Then soft.Close()
            ' CreateSubKey builds any missing keys along the path, so the whole chain exists
            ' afterwards.
            soft = Registry.CurrentUser.CreateSubKey("SOFTWARE\Zalvivo\Oblania") 'preventivni opaka
            soft.SetValue("ServerName", "")
            soft.SetValue("UserName", "")
            soft.SetValue("Remember", "")
        Else ' existujes
            soft.Close()
            soft = Registry.CurrentUser.OpenSubKey("SOFTWARE\Zalvivo\Oblania", True)
            soft.SetValue("ServerName", "")
            soft.SetValue("UserName", "")
            soft.SetValue("Remember", "")
        End If
        soft.Close()
    End Sub

    ''' <summary>
    ''' Hnizdo "HKCU" switches to the current user hive, and any other value, "HKLM" included, uses
    ''' the local machine. Errors are suppressed, so when the path is missing the count stays 0 and
    ''' the result is False rather than an exception.
    ''' </summary>
    Public Function ExistujeCestaRegistru(ByVal Hnizdo As String, ByVal CestaHnizda As String, ByVal Klic As String) As Boolean
        'zjistim, zda existuje konecny klic pro jednu cestu
        On Error Resume Next
        Dim OtevriPodklic As Microsoft.Win32.RegistryKey
        OtevriPodklic = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CestaHnizda, False)

        Select Case Hnizdo
            Case "HKCU"
                OtevriPodklic.Close()
                OtevriPodklic = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(CestaHnizda, False)
            Case "HKLM"
                '1stane
        End Select
        Dim pocetpodklicu As Long = OtevriPodklic.SubKeyCount
        ExistujeCestaRegistru = False
        Dim JeKey As Long
        For JeKey = 0 To pocetpodklicu - 1
            ' The match ignores case, and the loop keeps running after a match.
            If StrComp(OtevriPodklic.GetSubKeyNames(JeKey), Klic, CompareMethod.Text) = 0 Then ExistujeCestaRegistru = True
        Next
        OtevriPodklic.Close()
        Exit Function

    End Function

    ''' <summary>
    ''' Copies first and deletes the source tree only after the copy returns, so an error during
    ''' copying leaves the source in place; when no error is raised the result is True.
    ''' </summary>
    Function RenameSubKey(ByVal parentKey As Microsoft.Win32.RegistryKey, ByVal subKeyName As String, ByVal NewSubKeyName As String) As Boolean
        CopyKey(parentKey, subKeyName, NewSubKeyName)
        parentKey.DeleteSubKeyTree(subKeyName)
        Return True
    End Function

    ''' <summary>
    ''' CreateSubKey opens the destination if it already exists, so copying into an existing name
    ''' merges into it and overwrites values with the same names; the source is opened read-only.
    ''' </summary>
    Function CopyKey(ByVal parentKey As Microsoft.Win32.RegistryKey, ByVal keyNameToCopy As String, ByVal NewKeyName As String) As Boolean

        ' Create the new key.

        Dim destinationKey As Microsoft.Win32.RegistryKey = parentKey.CreateSubKey(NewKeyName)
        ' Open the sourceKey we are copying from.

        Dim sourceKey As Microsoft.Win32.RegistryKey = parentKey.OpenSubKey(keyNameToCopy)
        ' Copy the SubTree.

        RecurseCopyKey(sourceKey, destinationKey)
        sourceKey.Close()
        destinationKey.Close()
        Return True

    End Function

    ''' <summary>
    ''' Depth-first: a key's values are copied before its children, and each child pair is closed
    ''' once its whole subtree is done.
    ''' </summary>
    Private Sub RecurseCopyKey(ByVal sourceKey As Microsoft.Win32.RegistryKey, ByVal destinationKey As Microsoft.Win32.RegistryKey)

        ' Copy all the values.

        Dim sourceValueName As String
        For Each sourceValueName In sourceKey.GetValueNames()
            Dim objValue As Object = sourceKey.GetValue(sourceValueName)
            ' Writing with the source's kind keeps the type, so a DWORD stays a DWORD instead of
            ' being stored as a string.
            Dim valKind As Microsoft.Win32.RegistryValueKind = sourceKey.GetValueKind(sourceValueName)
            destinationKey.SetValue(sourceValueName, objValue, valKind)
        Next sourceValueName

        ' Copy all the keys.  Recurses.

        Dim sourceSubKeyName As String
        For Each sourceSubKeyName In sourceKey.GetSubKeyNames()
            Dim mySourceSubKey As Microsoft.Win32.RegistryKey = sourceKey.OpenSubKey(sourceSubKeyName)
            Dim myDestSubKey As Microsoft.Win32.RegistryKey = destinationKey.CreateSubKey(sourceSubKeyName)
            RecurseCopyKey(mySourceSubKey, myDestSubKey)
            mySourceSubKey.Close()
            myDestSubKey.Close()
        Next sourceSubKeyName

    End Sub

    ''' <summary>
    ''' Opens Odkud under HKLM for writing and copies its child ZdrojovyKlic to a sibling named
    ''' CilovyKlic.
    ''' </summary>
    Public Sub ZkopirujKlicRegistru(ByVal Odkud As String, ByVal ZdrojovyKlic As String, ByVal CilovyKlic As String)
        'kdzyz tady je Odkud jen pro zopakovani parametru
        Dim OtevriRegistr As Microsoft.Win32.RegistryKey
        OtevriRegistr = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Odkud, True)
        CopyKey(OtevriRegistr, ZdrojovyKlic, CilovyKlic)
        OtevriRegistr.Close()

    End Sub

    Public Function Version() As String
        Dim verze As FileVersionInfo
        verze = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Return verze.FileMajorPart & "." & verze.FileMinorPart & "." & verze.FileBuildPart & "." & verze.FilePrivatePart
    End Function

    Public Function Display() As String
        Dim version As FileVersionInfo
        version = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        ' Returns the Comments field of the same file version info.
        Return version.Comments
    End Function

    ''' <summary>
    ''' These three version numbers are not assigned in this module.
    ''' </summary>
    Public VerzeVarioData As Long
    Public VerzeVarioINI As Long

    Public VerzeVarioExe As Long

End Module
