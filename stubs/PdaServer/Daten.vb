' Stand-in for the main register's PDA server, which cannot be had here.
' The server's own data: read from the seed file (see the comments there for its format), plus
' the orders received, kept in memory only. Answers the synchronisation and table-status requests.
Imports System.Globalization
Imports System.IO

Public Class Gericht
    Public PLU, WG, Name, Beilage, Optn, Zwang, Gang As String
    Public Preis As Decimal ' below 0: free price, taken from the handheld
End Class

Public Class Auftrag
    Public SID As Long, M As String = "", LID As String = "0" ' server ID; handheld and its local ID
    Public Station As Long, Tisch As String, Gast As Integer, PID As Long
    Public PLU, Name As String, Anzahl As Integer, Menge As Integer = 1, Preis As Decimal
    Public Optn As String = "", Beilage As String = "", Gang As String = ""
    Public Zeit As Date = Now, Druck As Boolean
    Public Haupt As Auftrag ' main order of a side dish, Nothing for a main order
    Public Stand As Integer ' 0 open, 1 cancelled, 2 billed

    Public Function Kopie() As Auftrag
        Return DirectCast(MemberwiseClone(), Auftrag)
    End Function
End Class

Public Module Daten
    Public ReadOnly Sperre As New Object
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Personal As New List(Of String())
    Public Stationen As New List(Of String())
    Public Tische As New List(Of String())
    Public Gruppen As New List(Of String())
    Public Tasten As New List(Of String())
    Public Texte As New List(Of String())
    Public Gaenge As New List(Of String())
    Public Konfig As New List(Of String)
    Public Gerichte As New List(Of Gericht)
    Public Auftraege As New List(Of Auftrag)
    Public Gesehen As New Dictionary(Of String, Auftrag) ' "M|ID" -> order taken from that handheld
    Public Ruf As New Dictionary(Of String, Integer) ' table -> ringing state
    Public Bezahlt As New Dictionary(Of String, Long) ' table billed with nothing open -> who billed
    Public Geraete As New Dictionary(Of String, String) ' registered handhelds -> IP
    Public NaechsteSID As Long = 1, NaechsteRechnung As Long = 1

    Public Sub Laden(datei As String)
        Dim abschnitt = "", letzter As Auftrag = Nothing
        For Each zeile In File.ReadAllLines(datei)
            Dim z = zeile.Trim()
            If z = "" OrElse z.StartsWith("#") Then Continue For
            If z.StartsWith("[") Then
                abschnitt = z.Trim("["c, "]"c).ToLowerInvariant()
                Continue For
            End If
            Dim f = z.Split(";"c)
            For i = 0 To f.Length - 1 : f(i) = f(i).Trim() : Next
            Select Case abschnitt
                Case "personal" : Personal.Add(f)
                Case "stationen" : Stationen.Add(f)
                Case "tische"
                    Tische.Add(f)
                    If f.Length > 10 AndAlso Zahl(f(10)) <> 0 Then Ruf(Key(Zahl(f(0)), f(1))) = CInt(Zahl(f(10)))
                Case "gerichte"
                    Gerichte.Add(New Gericht With {.PLU = f(0), .WG = f(1), .Name = f(2), .Preis = If(f(3) = "*", -1D, Betrag(f(3))),
                                                   .Beilage = f(4), .Optn = f(5), .Zwang = f(6), .Gang = f(7)})
                Case "shortcutgruppen" : Gruppen.Add(f)
                Case "shortcuts" : Tasten.Add(f)
                Case "konfig" : Konfig.Add(z.Substring(z.IndexOf("="c) + 1).Trim())
                Case "kurztexte" : Texte.Add(f)
                Case "gaenge" : Gaenge.Add(f)
                Case "bestellungen"
                    Dim a As New Auftrag
                    If f(0) = "+" Then
                        a.Station = letzter.Station : a.Tisch = letzter.Tisch : a.Gast = letzter.Gast : a.PID = letzter.PID
                        a.Haupt = letzter : a.Menge = letzter.Anzahl : a.Anzahl = CInt(Zahl(f(2)))
                        letzter.Beilage &= If(letzter.Beilage = "", "", "|") & f(2) & "*" & f(1)
                        a.PLU = f(1)
                    Else
                        a.Station = Zahl(f(0)) : a.Tisch = f(1) : a.PLU = f(2) : a.Anzahl = CInt(Zahl(f(3)))
                        a.Gast = CInt(Zahl(f(4))) : a.PID = Zahl(f(5))
                        letzter = a
                    End If
                    Dim g = Gerichte.Find(Function(x) x.PLU = a.PLU)
                    a.Name = g.Name : a.Preis = g.Preis : a.Gang = If(a.Haupt Is Nothing, g.Gang, "")
                    Aufnehmen(a)
            End Select
        Next
        Log("seed: " & Personal.Count & " staff, " & Stationen.Count & " stations, " & Tische.Count & " tables, " &
            Gerichte.Count & " dishes, " & Auftraege.Count & " open orders")
    End Sub

    Public Function Zahl(s As String) As Long
        Return CLng(Val(s))
    End Function

    Public Function Betrag(s As String) As Decimal
        Dim d As Decimal
        Decimal.TryParse(s.Replace(","c, "."c), NumberStyles.Number, Inv, d)
        Return d
    End Function

    Public Function Key(station As Long, tisch As String) As String
        Return station & "|" & tisch.ToLowerInvariant()
    End Function

    ' Seed colours are "r,g,b"; the replies want "r{#}g{#}b" or "r|g|b".
    Function Farbe(s As String, sep As String) As String
        Return s.Replace(",", sep)
    End Function

    Function Zeilen(liste As List(Of String()), sep As String, recSep As String) As String
        Return String.Join(recSep, liste.ConvertAll(Function(f) String.Join(sep, f)))
    End Function

    Public Function Sync(code As String) As String
        Dim r As New List(Of String)
        Select Case code
            Case "551"
                Return "502" & Zeilen(Personal, "|", vbCrLf) & "\R"
            Case "554"
                For Each f In Stationen : r.Add(f(0) & "|" & f(1) & "|" & Farbe(f(2), "{#}")) : Next
                Return "505" & String.Join(vbCrLf, r) & "\R"
            Case "553"
                For Each g In Gerichte
                    If g.Preis >= 0 Then r.Add(String.Join("{#}", g.PLU, g.WG, g.Name, g.Beilage, g.Optn, g.Zwang, g.Gang))
                Next
                If Gruppen.Count > 0 Then
                    r.Add("---{#}SHORTCUTGROUP")
                    For Each f In Gruppen : r.Add(f(0) & "{#}" & f(1) & "{#}" & Farbe(f(2), "|")) : Next
                    r.Add("---{#}SHORTCUT")
                    For Each f In Tasten : r.Add(String.Join("{#}", f(0), f(1), f(2), f(3), Farbe(f(4), "|"))) : Next
                End If
                Return "503" & String.Join(vbCrLf, r) & "\R"
            Case "555"
                For Each f In Tische
                    r.Add(String.Join("|", f(0), f(1), f(2), f(3), f(4), f(5), f(6), Farbe(f(7), "{#}"), Farbe(f(8), "{#}"), Farbe(f(9), "{#}")))
                Next
                Return "506" & String.Join(vbCrLf, r) & "\R"
            Case "558"
                Return "508" & String.Join("|", Konfig) & "\R"
            Case "557"
                For Each f In Texte : r.Add(String.Join("|", f)) : Next
                r.Add("***GAENGE***")
                For Each f In Gaenge : r.Add(String.Join("|", f)) : Next
                Return "507" & String.Join("{vbCrLf}", r) & "\R"
        End Select
        Return "501\R"
    End Function

    ' Records "TischName|TischStatus|PersonalID" for every table of the station: 2 with open
    ' orders (owner: who ordered first), 1 billed with nothing open, 0 free; a ringing table sends
    ' its ringing state instead.
    Public Function TischStatus(station As Long) As String
        Dim r As New List(Of String)
        For Each t In Tische
            If Zahl(t(0)) <> station Then Continue For
            Dim k = Key(station, t(1)), s = 0, p As Long = 0
            Dim offen = Auftraege.Find(Function(a) a.Stand = 0 AndAlso Key(a.Station, a.Tisch) = k)
            If offen IsNot Nothing Then
                s = 2 : p = offen.PID
            ElseIf Bezahlt.ContainsKey(k) Then
                s = 1 : p = Bezahlt(k)
            End If
            If Ruf.ContainsKey(k) Then s = Ruf(k)
            r.Add(t(1) & "|" & s & "|" & p)
        Next
        Return String.Join("{#}", r)
    End Function

    ' Staff right by field number of the staff record: 4 RK, 5 RS, 6 RTZ, 7 RR.
    Public Function Darf(pid As Long, feld As Integer) As Boolean
        Dim p = Personal.Find(Function(f) Zahl(f(0)) = pid)
        Return p IsNot Nothing AndAlso p(feld) = "Wahr"
    End Function

    Public Function Einstellung(i As Integer) As String
        Return If(i < Konfig.Count, Konfig(i), "")
    End Function

    Public Function GangSort(gang As String) As Long
        Dim g = Gaenge.Find(Function(f) String.Equals(f(0), gang, StringComparison.OrdinalIgnoreCase))
        Return If(g Is Nothing, 0, Zahl(g(2)))
    End Function
End Module
