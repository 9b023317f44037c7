' Holds one order line as a mutable record. All of its state lives in the private structure
' g_Order, and each property reads or writes one field of it directly. Both constructors reset
' every field to the same defaults and differ only in PLU. LoadFromDtR fills the record from a
' DataRow by column position. The bBeilage flag chooses between two column layouts: one for main
' items and one for Beilage rows. Load errors are logged through Protokoll and swallowed.
Imports System.Data.SqlServerCe


Public Class clsOrder
    ''' <summary>
    ''' nRowNr and nColNr have no property, so only the constructors touch them; every other member
    ''' is reachable through a property of a different or identical name.
    ''' </summary>
    Private Structure DLG_Order
        Public nRowIndex As Integer
        Public nRowNr As Integer
        Public nColNr As Integer
        Public PDAID As Int64               ' Identifikation des Datensatzes bei synchro
        Public ServerID As Int64           ' Identifikation des Datensatzes bei synchro
        Public bBeilage As Boolean
        Public PLU As String
        Public Name As String
        Public Preis As Double
        Public SendeKZ As Integer
        Public BeilagenZwang As Boolean
        Public OptionenExist As Boolean
        Public GewaehlteBeilagen As String
        Public MoeglicheBeilagen As String
        Public GewaehlteOption As String
        Public Menge As Integer
        Public MengeOrderID As Integer
        Public Gedruckt As Boolean
        Public Gang As String
        Public Gast As Integer
        Public Drucker As Integer
        Public Mwst As Double
        Public BOID As Integer
    End Structure

    ''' <summary>
    ''' Because DLG_Order is a Structure, this field is stored inline in each clsOrder, so two
    ''' instances never share order state.
    ''' </summary>
    Private g_Order As DLG_Order

    ''' <summary>
    ''' Maps to nRowIndex and not to nRowNr, so the property name and the field name differ.
    ''' </summary>
    Public Property LvwIndex() As Integer
        Get
            Return g_Order.nRowIndex
        End Get
        Set(ByVal Value As Integer)
            g_Order.nRowIndex = Value
        End Set
    End Property
    Public Property PLU() As String
        Get
            Return g_Order.PLU
        End Get
        Set(ByVal Value As String)
            g_Order.PLU = Value
        End Set
    End Property
    Public Property Menge() As Integer
        Get
            Return g_Order.Menge
        End Get
        Set(ByVal Value As Integer)
            g_Order.Menge = Value
        End Set
    End Property
    ''' <summary>
    ''' For main items, LoadFromDtR copies Menge into this field; for Beilage rows it reads column 9
    ''' instead.
    ''' </summary>
    Public Property MengeOrderID() As Integer
        Get
            Return g_Order.MengeOrderID
        End Get
        Set(ByVal Value As Integer)
            g_Order.MengeOrderID = Value
        End Set
    End Property
    Public Property IsBeilage() As Boolean
        Get
            Return g_Order.bBeilage
        End Get
        Set(ByVal Value As Boolean)
            g_Order.bBeilage = Value
        End Set
    End Property
    Public Property MustUseBeilage() As Boolean
        Get
            Return g_Order.BeilagenZwang
        End Get
        Set(ByVal Value As Boolean)
            g_Order.BeilagenZwang = Value
        End Set
    End Property
    Public Property OptionenExist() As Boolean
        Get
            Return g_Order.OptionenExist
        End Get
        Set(ByVal Value As Boolean)
            g_Order.OptionenExist = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return g_Order.Name
        End Get
        Set(ByVal Value As String)
            g_Order.Name = Value
        End Set
    End Property
    Public Property GewaehlteBeilagen() As String
        Get
            Return g_Order.GewaehlteBeilagen
        End Get
        Set(ByVal Value As String)
            g_Order.GewaehlteBeilagen = Value
        End Set
    End Property
    Public Property MoeglicheBeilagen() As String
        Get
            Return g_Order.MoeglicheBeilagen
        End Get
        Set(ByVal Value As String)
            g_Order.MoeglicheBeilagen = Value
        End Set
    End Property
    Public Property GewaehlteOption() As String
        Get
            Return g_Order.GewaehlteOption
        End Get
        Set(ByVal Value As String)
            g_Order.GewaehlteOption = Value
        End Set
    End Property
    Public Property Preis() As Double
        Get
            Return g_Order.Preis
        End Get
        Set(ByVal Value As Double)
            g_Order.Preis = Value
        End Set
    End Property
    Public Property SendeKZ() As Integer
        Get
            Return g_Order.SendeKZ
        End Get
        Set(ByVal Value As Integer)
            g_Order.SendeKZ = Value
        End Set
    End Property
    Public Property ServerID() As Int64
        Get
            Return g_Order.ServerID
        End Get
        Set(ByVal Value As Int64)
            g_Order.ServerID = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs BOID, which LoadFromDtR sets only for Beilage rows (column 7); a main item keeps its
    ''' earlier value, 0 after construction.
    ''' </summary>
    Public Property BeilagezurOrderID() As Integer
        Get
            Return g_Order.BOID
        End Get
        Set(ByVal Value As Integer)
            g_Order.BOID = Value
        End Set
    End Property
    Public Property PDAID() As Int64
        Get
            Return g_Order.PDAID
        End Get
        Set(ByVal Value As Int64)
            g_Order.PDAID = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to Gedruckt, which LoadFromDtR derives from a numeric column where any non-zero value
    ''' counts as printed.
    ''' </summary>
    Public Property Druck() As Boolean
        Get
            Return g_Order.Gedruckt
        End Get
        Set(ByVal Value As Boolean)
            g_Order.Gedruckt = Value
        End Set
    End Property
    Public Property Gast() As Integer
        Get
            Return g_Order.Gast
        End Get
        Set(ByVal Value As Integer)
            g_Order.Gast = Value
        End Set
    End Property
    Public Property Gang() As String
        Get
            Return g_Order.Gang
        End Get
        Set(ByVal Value As String)
            g_Order.Gang = Value
        End Set
    End Property
    Public Property Mwst() As Double
        Get
            Return g_Order.Mwst
        End Get
        Set(ByVal Value As Double)
            g_Order.Mwst = Value
        End Set
    End Property
    Public Property Drucker() As Integer
        Get
            Return g_Order.Drucker
        End Get
        Set(ByVal Value As Integer)
            g_Order.Drucker = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults give one portion (Menge and MengeOrderID 1) for guest 1, and strings start empty
    ''' rather than Nothing.
    ''' </summary>
    Public Sub New()
        g_Order.nRowIndex = 0
        g_Order.nRowNr = 0
        g_Order.nColNr = 0
        g_Order.ServerID = 0
        g_Order.PDAID = 0
        g_Order.Preis = 0
        g_Order.PLU = ""
        g_Order.Name = ""
        g_Order.SendeKZ = 0
        g_Order.bBeilage = False
        g_Order.Menge = 1
        g_Order.MengeOrderID = 1
        g_Order.BeilagenZwang = False
        g_Order.OptionenExist = False
        g_Order.GewaehlteBeilagen = ""
        g_Order.GewaehlteOption = ""
        g_Order.MoeglicheBeilagen = ""
        g_Order.Gedruckt = False
        g_Order.Gang = ""
        g_Order.Gast = 1
        g_Order.Mwst = 0.0
        g_Order.Drucker = 0
        g_Order.BOID = 0
    End Sub

    ''' <summary>
    ''' Repeats the parameterless defaults field by field except PLU, so a changed default must be
    ''' changed in both constructors.
    ''' </summary>
    Public Sub New(ByVal szPLU As String)
        g_Order.nRowIndex = 0
        g_Order.nRowNr = 0
        g_Order.nColNr = 0
        g_Order.ServerID = 0
        g_Order.PDAID = 0
        g_Order.Preis = 0
        g_Order.PLU = szPLU
        g_Order.Name = ""
        g_Order.SendeKZ = 0
        g_Order.bBeilage = False
        g_Order.Menge = 1
        g_Order.MengeOrderID = 1
        g_Order.BeilagenZwang = False
        g_Order.OptionenExist = False
        g_Order.GewaehlteBeilagen = ""
        g_Order.GewaehlteOption = ""
        g_Order.MoeglicheBeilagen = ""
        g_Order.Gedruckt = False
        g_Order.Gang = ""
        g_Order.Gast = 1
        g_Order.Mwst = 0.0
        g_Order.Drucker = 0
        g_Order.BOID = 0
    End Sub

    ''' <summary>
    ''' Fixed positions for both layouts: 0 PLU, 1 Menge, 2 Name, 3 SendeKZ, 4 ServerID, 5 Preis, 6
    ''' PDAID; the columns from 7 on depend on bBeilage. Fields are assigned in order, so an
    ''' exception leaves the earlier fields updated and the later ones at their previous values.
    ''' </summary>
    Public Sub LoadFromDtR(ByVal dtR As DataRow, Optional ByVal bBeilage As Boolean = False)
        Try


            ' CInt and CLng throw on DBNull, so columns 1, 3, 4 and 6 must hold values; only
            ' columns 5, 10/11 and 12 are null-checked.
            g_Order.Menge = CInt(dtR(1))
            g_Order.PLU = dtR(0).ToString
            g_Order.ServerID = CLng(dtR(4))
            g_Order.PDAID = CLng(dtR(6))
            g_Order.Name = dtR(2).ToString
            ' Only main items get column 12 appended after a slash, and only when it is non-null
            ' and non-empty: Name "Soup" and column 12 "large" give "Soup/large".
            If Not bBeilage Then
                If Not dtR(12) Is Nothing Then
                    If Not IsDBNull(dtR(12)) Then
                        If Len(dtR(12)) > 0 Then
                            g_Order.Name = g_Order.Name & "/" & dtR(12).ToString()
                        End If
                    End If
                End If
            End If
            g_Order.SendeKZ = CInt(dtR(3))

            ' A null price becomes 0.0 instead of throwing.
            If Not IsDBNull(dtR(5)) Then
                g_Order.Preis = CDbl(dtR(5))
            Else
                g_Order.Preis = 0.0
            End If

            g_Order.bBeilage = bBeilage
            ' Always reset on load, whatever the constructor or an earlier call set.
            g_Order.BeilagenZwang = False

            If bBeilage Then
                g_Order.MengeOrderID = CInt(dtR(9))
                ' Math.Abs makes the flag true for any non-zero value: -1 and 1 both give True, 0
                ' gives False.
                g_Order.Gedruckt = Math.Abs(CInt(dtR(8))) <> 0
                ' When the guest column is null, Gast keeps its previous value, which is 1 after
                ' construction.
                If Not IsDBNull(dtR(10)) Then
                    g_Order.Gast = CInt(dtR(10))
                End If

                g_Order.BOID = CInt(dtR(7))
            Else
                ' Compared with the Beilage layout, columns 7 and 8 change meaning: here 7 is
                ' MoeglicheBeilagen, 8 GewaehlteBeilagen, 9 the printed flag, 10 Gang and 11 Gast.
                g_Order.MengeOrderID = g_Order.Menge
                g_Order.GewaehlteBeilagen = dtR(8).ToString
                g_Order.MoeglicheBeilagen = dtR(7).ToString
                g_Order.Gedruckt = Math.Abs(CInt(dtR(9))) <> 0
                If Not IsDBNull(dtR(11)) Then
                    g_Order.Gast = CInt(dtR(11))
                End If
                g_Order.Gang = dtR(10).ToString
            End If
        Catch ex As Exception
            ' The exception does not propagate, so the caller cannot tell that the record is only
            ' partly loaded.
            Protokoll("clsOrder.LoadFromDtR" & ex.ToString, True, 0)
        End Try
    End Sub

End Class
