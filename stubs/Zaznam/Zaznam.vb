' Zástupce za MSACCESS.EXE a explorer: nic nespouští, jen zapíše argumenty, se kterými byl
' spuštěn, po jednom na řádek do souboru vedle sebe se jménem "<své jméno>.txt".
Module Zaznam

    Sub Main(ByVal argumenty() As String)
        IO.File.WriteAllLines(Reflection.Assembly.GetEntryAssembly().Location & ".txt", argumenty)
    End Sub

End Module
