' Stand-in for the main register's PDA server, which cannot be had here.
' Orders: take (600), list (650), cancel (597), next course (798), guest change (800),
' bill (652) and split (697), all on the in-memory order list of Daten.
Imports System.Text

Public Module Bestellungen
    ReadOnly CrLf As String() = {vbCrLf}

    ' Gives the order a server ID and "prints" it, unless its course waits for "next course".
    Public Sub Aufnehmen(a As Auftrag)
        a.SID = NaechsteSID
        NaechsteSID += 1
        If a.Haupt IsNot Nothing Then
            a.Druck = a.Haupt.Druck
        Else
            Dim ersterGang = If(Gaenge.Count = 0, 0, Gaenge.Min(Function(f) Zahl(f(2))))
            a.Druck = Not (Einstellung(6) = "ON" AndAlso GangSort(a.Gang) > ersterGang)
        End If
        Auftraege.Add(a)
        Bezahlt.Remove(Key(a.Station, a.Tisch))
        If a.Druck Then Drucken("bon", a)
    End Sub

    Sub Drucken(was As String, a As Auftrag)
        Log("   " & was & " " & a.Station & "/" & a.Tisch & ": " & a.Anzahl & " x " & a.Name &
            If(a.Optn <> "", " (" & a.Optn & ")", "") & " [" & a.SID & "]")
    End Sub

    Function Suche(sid As Long) As Auftrag
        Return Auftraege.Find(Function(a) a.SID = sid)
    End Function

    Function Beilagen(h As Auftrag) As List(Of Auftrag)
        Return Auftraege.FindAll(Function(a) a.Haupt Is h)
    End Function

    Function AmTisch(a As Auftrag, station As Long, tisch As String) As Boolean
        Return a.Station = station AndAlso String.Equals(a.Tisch, tisch, StringComparison.OrdinalIgnoreCase)
    End Function

    Function Geld(d As Decimal) As String
        Return d.ToString("0.00", Inv)
    End Function

    ' 600: "M{#}" then CRLF records, main orders 21 fields, side dishes ("B" before the PLU) 15.
    Public Function Bestellen(body As String) As String
        Dim z = body.Split(CrLf, StringSplitOptions.None)
        Dim m = Split(z(0), "{#}")(0)
        Dim ok As New List(Of String), doppelt As New List(Of String), fremd As New List(Of String)
        For i = 1 To z.Length - 1
            Dim f = Split(z(i), "{#}")
            If f.Length < 15 Then Continue For
            Dim side = f(3).StartsWith("B")
            If Not side AndAlso f.Length < 21 Then Continue For
            Dim id = If(side, "B" & f(10), f(15))
            Dim plu = If(side, f(3).Substring(1), f(3))
            Dim alt As Auftrag = Nothing
            ' A repeat of a taken order (same handheld, ID and content) is a duplicate.
            If Gesehen.TryGetValue(m & "|" & id, alt) AndAlso alt.PLU = plu AndAlso alt.Anzahl = Zahl(f(4)) AndAlso
               AmTisch(alt, Zahl(f(0)), f(1)) Then
                doppelt.Add(id)
                Continue For
            End If
            Dim g = Gerichte.Find(Function(x) x.PLU = plu)
            Dim haupt As Auftrag = Nothing
            If side Then Gesehen.TryGetValue(m & "|" & f(9), haupt)
            If g Is Nothing OrElse (side AndAlso haupt Is Nothing) Then
                fremd.Add(id)
                Continue For
            End If
            ' Price from the dish data; free items and fixed-price discounts take the handheld's
            ' price, a percent discount (RabattArt 0) takes that many percent off.
            Dim preis = g.Preis, preisVomGeraet = Betrag(f(If(side, 14, 9)))
            If preis < 0 Then preis = preisVomGeraet
            Dim rabatt = f(If(side, 12, 17)) ' InRabatt, a bit column: the handheld sends "True"/"False"
            If rabatt = "True" OrElse Zahl(rabatt) <> 0 Then
                preis = If(Zahl(f(If(side, 13, 18))) = 1, preisVomGeraet, Math.Round(preis * (100 - preisVomGeraet) / 100, 2))
            End If
            Dim a As New Auftrag With {.M = m, .LID = If(side, f(10), f(15)), .Station = Zahl(f(0)), .Tisch = f(1),
                .Gast = CInt(Zahl(f(2))), .PLU = plu, .Name = If(g.Preis < 0, f(5), g.Name), .Anzahl = CInt(Zahl(f(4))),
                .PID = Zahl(f(7)), .Preis = preis, .Haupt = haupt}
            If side Then
                a.Menge = CInt(Zahl(f(11)))
            Else
                a.Optn = f(13) : a.Beilage = f(14) : a.Gang = f(19)
            End If
            Gesehen(m & "|" & id) = a
            ok.Add(id)
            If a.Anzahl > 0 Then Aufnehmen(a) ' a side dish with 0 was taken back on the handheld
        Next
        Dim r = ""
        If fremd.Count > 0 Then r &= "697" & String.Join("*", fremd) & "\R"
        If doppelt.Count > 0 Then r &= "698" & String.Join("*", doppelt) & "\R"
        Return r & "601" & String.Join("#", ok) & "\R"
    End Function

    ' 650: "M{#}StationID{#}Tisch{#}0" -> header, then each open main order followed by its side dishes.
    Public Function Liste(body As String) As String
        Dim f = Split(body, "{#}")
        If f.Length < 3 Then Return "100\R"
        Dim st = Zahl(f(1)), t = f(2)
        Dim tischSatz = Tische.Find(Function(x) Zahl(x(0)) = st AndAlso String.Equals(x(1), t, StringComparison.OrdinalIgnoreCase))
        If tischSatz IsNot Nothing Then t = tischSatz(1)
        Dim sb As New StringBuilder("651z{#}" & st & "{#}" & t)
        For Each a In Auftraege.FindAll(Function(x) x.Stand = 0 AndAlso x.Haupt Is Nothing AndAlso AmTisch(x, st, t))
            Dim alter = Now - a.Zeit
            sb.Append(vbCrLf & String.Join("{#}", a.PLU, a.Name, a.Anzahl, Geld(a.Preis), a.Tisch, a.Station, a.SID, a.Beilage,
                Math.Floor(alter.TotalDays), Math.Floor(alter.TotalMinutes), If(a.Druck, 1, 0), a.LID, a.Gast, a.Gang, a.PID))
            For Each b In Beilagen(a).FindAll(Function(x) x.Stand = 0)
                sb.Append(vbCrLf & String.Join("{#}", "B" & b.PLU, b.Name, b.Anzahl & "*" & b.Menge, Geld(b.Preis), b.Tisch,
                    b.Station, b.SID, a.SID, If(b.Druck, 1, 0), b.M, b.LID, b.PID))
            Next
        Next
        Return sb.ToString() & "\R"
    End Function

    ' 597: "M{#}PID{#}StationID{#}Tisch{#}" CRLF "SOrderID{#}..." -> "598#SOrderID" per cancelled order.
    Public Function Storno(body As String) As String
        Dim z = body.Split(CrLf, 2, StringSplitOptions.None)
        Dim k = Split(z(0), "{#}")
        If z.Length < 2 OrElse k.Length < 4 OrElse Not Darf(Zahl(k(1)), 5) Then Return "100\R"
        Dim r = ""
        For Each s In Split(z(1).Replace(vbCrLf, "{#}"), "{#}")
            Dim a = Suche(Zahl(s))
            If a Is Nothing OrElse a.Haupt IsNot Nothing OrElse a.Stand = 2 Then Continue For
            If a.Stand = 0 Then Drucken("cancelled", a)
            a.Stand = 1
            For Each b In Beilagen(a) : b.Stand = 1 : Next
            r &= "598#" & a.SID & "\R"
        Next
        Return If(r = "", "100\R", r)
    End Function

    ' 798: "M{#}PID{#}StationID{#}Tisch{#}" -> prints the orders of the next waiting course; no reply.
    Public Function NaechsterGang(body As String) As String
        Dim k = Split(body, "{#}")
        If k.Length < 4 Then Return ""
        Dim wartend = Auftraege.FindAll(Function(a) a.Stand = 0 AndAlso Not a.Druck AndAlso a.Haupt Is Nothing AndAlso AmTisch(a, Zahl(k(2)), k(3)))
        If wartend.Count = 0 Then
            Log("   no course waiting")
            Return ""
        End If
        Dim n = wartend.Min(Function(a) GangSort(a.Gang))
        For Each a In wartend.FindAll(Function(x) GangSort(x.Gang) = n)
            a.Druck = True
            Drucken("bon next course", a)
            For Each b In Beilagen(a) : b.Druck = True : Next
        Next
        Return ""
    End Function

    ' 800: "M" CRLF "SID{#}Old{#}New{#}ID" CRLF ... -> "808ID#ID..." for the changes made.
    Public Function GastWechsel(body As String) As String
        Dim ids As New List(Of String)
        For Each z In body.Split(CrLf, StringSplitOptions.None).Skip(1)
            Dim f = Split(z, "{#}")
            If f.Length < 4 Then Continue For
            Dim a = Suche(Zahl(f(0)))
            If a Is Nothing Then Continue For
            a.Gast = CInt(Zahl(f(2)))
            For Each b In Beilagen(a) : b.Gast = a.Gast : Next
            ids.Add(f(3))
        Next
        Return "808" & String.Join("#", ids) & "\R"
    End Function

    ' 652: "{#}M{#}PID{#}StationID{#}Tisch{#}Zahlart{#}BonArt{#}Drucker{#}Gaeste" CRLF "SOrderID{#}" ...
    ' Bills the listed open main orders with their side dishes, all or nothing.
    Public Function Rechnung(body As String) As String
        Dim z = body.Split(CrLf, StringSplitOptions.None)
        Dim k = Split(z(0), "{#}")
        If k.Length < 9 Then Return "100\R"
        Dim m = k(1), st = Zahl(k(3)), t = k(4)
        Dim fehler = "100" & m & "#" & st & "#" & t & "\R"
        If (k(5) = "K" AndAlso Einstellung(7) <> "TRUE") OrElse (k(5) = "D" AndAlso Einstellung(8) <> "TRUE") Then Return fehler
        Dim posten As New List(Of Auftrag)
        For i = 1 To z.Length - 1
            For Each s In Split(z(i), "{#}")
                If s.Trim() = "" Then Continue For
                Dim a = Suche(Zahl(s))
                If a Is Nothing OrElse a.Stand <> 0 OrElse a.Haupt IsNot Nothing OrElse Not AmTisch(a, st, t) OrElse posten.Contains(a) Then Return fehler
                posten.Add(a)
            Next
        Next
        If posten.Count = 0 Then Return fehler
        Dim nr = NaechsteRechnung, summe As Decimal = 0
        NaechsteRechnung += 1
        For Each a In posten
            a.Stand = 2 : summe += a.Anzahl * a.Preis
            For Each b In Beilagen(a).FindAll(Function(x) x.Stand = 0)
                b.Stand = 2 : summe += b.Anzahl * b.Menge * b.Preis
            Next
        Next
        If Not Auftraege.Exists(Function(a) a.Stand = 0 AndAlso AmTisch(a, st, t)) Then Bezahlt(Key(st, t)) = Zahl(k(2))
        Log("   invoice " & nr & " " & st & "/" & t & ": " & Geld(summe) & " (" & k(5) & ", " & k(6) & ", " & k(7) & ", guests " & k(8) & ")")
        Return "653" & m & "#" & st & "#" & t & "#" & nr & "\R"
    End Function

    ' 697: "{#}M{#}PID{#}StationID{#}Tisch" CRLF "SOrderID{#}" -> an order of n becomes n orders of 1.
    Public Function Teilen(body As String) As String
        Dim z = body.Split(CrLf, StringSplitOptions.None)
        If z.Length < 2 Then Return "100\R"
        Dim a = Suche(Zahl(Split(z(1), "{#}")(0)))
        If a Is Nothing OrElse a.Stand <> 0 OrElse a.Haupt IsNot Nothing OrElse a.Anzahl < 2 Then Return "100\R"
        Dim bs = Beilagen(a)
        For Each b In bs : b.Menge = 1 : Next
        For i = 2 To a.Anzahl
            Dim c = a.Kopie()
            c.Anzahl = 1 : c.M = "" : c.LID = "0" : c.SID = NaechsteSID : NaechsteSID += 1
            Auftraege.Add(c)
            For Each b In bs
                Dim d = b.Kopie()
                d.Haupt = c : d.M = "" : d.LID = "0" : d.SID = NaechsteSID : NaechsteSID += 1
                Auftraege.Add(d)
            Next
        Next
        Log("   split [" & a.SID & "] " & a.Name & " into " & a.Anzahl)
        a.Anzahl = 1
        Return "679\R"
    End Function
End Module
