' Zástupce za Jet OLE DB (System.Data.OleDb), které Mono nemá: jen členy, které program volá.
' Data Source otevře jako databázi SQLite (Mono.Data.Sqlite), SQL spustí tak, jak je napsané,
' s parametry ? v pořadí, a kde řetězec připojení jmenuje "Jet OLEDB:System database", pustí
' jen účet z tabulky MSysAccounts (Name, Password) toho souboru, jako Jet.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Public Property ConnectionString As String = ""
        Friend Spojeni As SqliteConnection

        Public Sub Open()
            Dim hodnoty As New Collections.Generic.Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each cast As String In ConnectionString.Split(";"c)
                Dim rovno As Integer = cast.IndexOf("="c)
                ' Splits at every semicolon with no quoting, so a quoted value holding ';' is cut
                ' apart, whereas OleDbConnection accepts it.
                If rovno > 0 Then hodnoty(cast.Substring(0, rovno).Trim()) = cast.Substring(rovno + 1).Trim()
            Next
            Dim pracovniSkupina As String = Nothing
            If hodnoty.TryGetValue("Jet OLEDB:System database", pracovniSkupina) Then
                Dim uzivatel As String = Nothing, heslo As String = Nothing
                If Not hodnoty.TryGetValue("User Id", uzivatel) Then uzivatel = "Admin"
                If Not hodnoty.TryGetValue("Password", heslo) Then heslo = ""
                Using skupina As SqliteConnection = Otevri(pracovniSkupina), dotaz As SqliteCommand = skupina.CreateCommand()
                    dotaz.CommandText = "SELECT Password FROM MSysAccounts WHERE Name = ? COLLATE NOCASE"
                    dotaz.Parameters.Add(New SqliteParameter With {.Value = uzivatel})
                    Dim ulozene As Object = dotaz.ExecuteScalar()
                    If ulozene Is Nothing OrElse If(TypeOf ulozene Is DBNull, "", CStr(ulozene)) <> heslo Then
                        Throw New InvalidOperationException("Neplatný účet nebo heslo pracovní skupiny: " & uzivatel)
                    End If
                End Using
            End If
            ' Calling Open on an open connection here just replaces the SQLite connection;
            ' OleDbConnection.Open throws InvalidOperationException instead.
            Close()
            Spojeni = Otevri(hodnoty("Data Source"))
        End Sub

        Public Sub Close()
            If Spojeni IsNot Nothing Then Spojeni.Dispose()
            Spojeni = Nothing
        End Sub

        ''' <summary>Otevře soubor podle cesty, jak ji sestavil program pro Windows.</summary>
        Private Shared Function Otevri(ByVal cesta As String) As SqliteConnection
            cesta = cesta.Replace("\"c, "/"c)
            Do While cesta.Contains("//")
                cesta = cesta.Replace("//", "/")
            Loop
            Dim spojeni As New SqliteConnection("Data Source=" & cesta & ";FailIfMissing=True")
            spojeni.Open()
            Return spojeni
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Hodnoty As New Collections.Generic.List(Of Object)

        ''' <summary>
        ''' Returns nothing, unlike the real AddWithValue, which returns the new OleDbParameter.
        ''' </summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Hodnoty.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly Text As String, Pripojeni As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            Text = cmdText
            Pripojeni = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            If Pripojeni.Spojeni Is Nothing Then Throw New InvalidOperationException("Připojení není otevřené.")
            Dim prikaz As SqliteCommand = Pripojeni.Spojeni.CreateCommand()
            prikaz.CommandText = Text
            For Each hodnota As Object In Parameters.Hodnoty
                prikaz.Parameters.Add(New SqliteParameter With {.Value = hodnota})
            Next
            Return New OleDbDataReader(prikaz.ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Ctenar As SqliteDataReader

        Friend Sub New(ByVal ctenar As SqliteDataReader)
            Me.Ctenar = ctenar
        End Sub

        Public Function Read() As Boolean
            Return Ctenar.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return Ctenar.GetValue(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Ctenar.GetValue(Ctenar.GetOrdinal(name))
            End Get
        End Property

        Public Sub Close()
            Ctenar.Close()
        End Sub
    End Class

End Namespace
