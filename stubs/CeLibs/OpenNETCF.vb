' Stand-in for the OpenNETCF Smart Device Framework (a Windows CE library that cannot be had here):
' only the members ZenvaVio calls, handing on to .NET/Mono where it can. The wireless adapter is a
' device: a plain stand-in with one wireless adapter that has this machine's address.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms

Namespace OpenNETCF
    Public Class Environment2
        Public Shared ReadOnly Property MachineName As String
            Get
                Return Environment.MachineName
            End Get
        End Property
        Public Shared ReadOnly Property SdfVersion As Version
            Get
                Return GetType(Environment2).Assembly.GetName().Version
            End Get
        End Property
        Public Shared ReadOnly Property OSVersion As OperatingSystem
            Get
                Return Environment.OSVersion
            End Get
        End Property
        Public Shared ReadOnly Property Version As Version
            Get
                Return Environment.Version
            End Get
        End Property
    End Class
End Namespace

Namespace OpenNETCF.WindowsCE
    ''' <summary>Memory figures of this machine, read from /proc/meminfo (in bytes).</summary>
    Public Class MemoryManagement
        Private Shared Function MemInfo(ByVal key As String) As Long
            For Each line As String In IO.File.ReadAllLines("/proc/meminfo")
                If line.StartsWith(key & ":") Then
                    Return CLng(line.Substring(key.Length + 1).Trim().Split(" "c)(0)) * 1024
                End If
            Next
            Return 0
        End Function
        Public Shared ReadOnly Property TotalPhysicalMemory As Long
            Get
                Return MemInfo("MemTotal")
            End Get
        End Property
        Public Shared ReadOnly Property AvailablePhysicalMemory As Long
            Get
                Return MemInfo("MemAvailable")
            End Get
        End Property
        Public Shared ReadOnly Property TotalVirtualMemory As Long
            Get
                Return MemInfo("MemTotal") + MemInfo("SwapTotal")
            End Get
        End Property
        Public Shared ReadOnly Property AvailableVirtualMemory As Long
            Get
                Return MemInfo("MemAvailable") + MemInfo("SwapFree")
            End Get
        End Property
        Public Shared ReadOnly Property MemoryLoad As Integer
            Get
                Return CInt(100 - 100 * AvailablePhysicalMemory / TotalPhysicalMemory)
            End Get
        End Property
    End Class
End Namespace

Namespace OpenNETCF.Diagnostics
    Public Class Stopwatch
        Inherits System.Diagnostics.Stopwatch
        Public Shared Shadows Function StartNew() As Stopwatch
            Dim sw As New Stopwatch
            sw.Start()
            Return sw
        End Function
    End Class
End Namespace

Namespace OpenNETCF.ComponentModel
    Public Class DoWorkEventArgs
        Inherits EventArgs
        Public Property Result As Object
    End Class

    Public Class RunWorkerCompletedEventArgs
        Inherits EventArgs
        Public Property Result As Object
    End Class

    ''' <summary>Runs DoWork on a thread of its own; RunWorkerCompleted runs on the control's thread.</summary>
    Public Class BackgroundWorker
        Implements IDisposable
        Private ReadOnly _control As Control
        Public Event DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Public Event RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Public Property WorkerSupportsCancellation As Boolean
        Public Property IsBusy As Boolean

        Public Sub New(ByVal control As Control)
            _control = control
        End Sub

        ''' <summary>
        ''' CancelAsync does nothing in this stub, and there is no CancellationPending property to
        ''' poll, so running work cannot be cancelled; the .NET BackgroundWorker sets
        ''' CancellationPending for DoWork to check.
        ''' </summary>
        Public Sub CancelAsync()
        End Sub

        Public Sub RunWorkerAsync()
            If IsBusy Then Throw New InvalidOperationException("BackgroundWorker is busy")
            IsBusy = True
            Dim t As New Thread(Sub() Work())
            t.IsBackground = True
            t.Start()
        End Sub

        Private Sub Work()
            Dim e As New DoWorkEventArgs
            Dim done As New RunWorkerCompletedEventArgs
            ' An exception thrown in DoWork is swallowed here, and RunWorkerCompleted still runs
            ' with Result left Nothing; the .NET BackgroundWorker hands such an exception to the
            ' completed handler in its Error property instead.
            Try
                RaiseEvent DoWork(Me, e)
                done.Result = e.Result
            Catch ex As Exception
            End Try
            Dim finish As MethodInvoker = Sub()
                                              IsBusy = False
                                              RaiseEvent RunWorkerCompleted(Me, done)
                                          End Sub
            If _control IsNot Nothing AndAlso _control.IsHandleCreated AndAlso Not _control.IsDisposed Then
                _control.BeginInvoke(finish)
            Else
                finish()
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace OpenNETCF.Net.NetworkInformation
    Public Enum IPStatus
        Success = 0
        DestinationNetworkUnreachable = 11002
        DestinationHostUnreachable = 11003
        TimedOut = 11010
        Unknown = -1
    End Enum

    Public Class PingException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class PingReply
        Public Property Status As IPStatus
    End Class

    Public Class Ping
        Public Function Send(ByVal host As String, ByVal timeout As Integer) As PingReply
            Try
                Using p As New System.Net.NetworkInformation.Ping
                    Dim s As System.Net.NetworkInformation.IPStatus = p.Send(host, timeout).Status
                    Dim r As New PingReply With {.Status = IPStatus.Unknown}
                    If [Enum].IsDefined(GetType(IPStatus), CInt(s)) Then r.Status = CType(CInt(s), IPStatus)
                    Return r
                End Using
            Catch ex As System.Net.NetworkInformation.PingException
                Throw New PingException(ex.Message, ex)
            End Try
        End Function
    End Class
End Namespace

Namespace OpenNETCF.Net
    Public Enum NdisNotificationType
        NdisMediaConnect = 1
        NdisMediaDisconnect = 2
        NdisMediaSpecific = 4
        NdisBind = 16
        NdisUnbind = 32
        NdisResetStart = 64
        NdisResetEnd = 128
    End Enum

    Public Enum StrengthType
        NoSignal
        VeryLow
        Low
        Good
        VeryGood
        Excellent
    End Enum

    Public Class AdapterException
        Inherits Exception
    End Class

    Public Class AdapterNotificationArgs
        Inherits EventArgs
        Public Property NotificationType As NdisNotificationType
    End Class

    ''' <summary>Device stand-in: no NDIS events arise here, so it never raises AdapterNotification.</summary>
    Public Class AdapterStatusMonitor
        Public Shared ReadOnly NDISMonitor As New AdapterStatusMonitor
        Public Event AdapterNotification(ByVal sender As Object, ByVal e As AdapterNotificationArgs)
        Public Sub StartStatusMonitoring()
        End Sub
        Public Sub StopStatusMonitoring()
        End Sub
    End Class

    Public Class SignalStrength
        Public Property Strength As StrengthType
    End Class

    ''' <summary>Device stand-in: this machine as one wireless adapter; its access point is the network last set.</summary>
    Public Class Adapter
        Private Shared _accessPoint As String = ""
        Public ReadOnly Property Name As String = "WLAN1"
        Public ReadOnly Property IsWireless As Boolean = True

        Public ReadOnly Property CurrentIpAddress As String
            Get
                For Each a As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                    If a.AddressFamily = AddressFamily.InterNetwork Then Return a.ToString()
                Next
                Return IPAddress.Loopback.ToString()
            End Get
        End Property

        Public ReadOnly Property AssociatedAccessPoint As String
            Get
                Return _accessPoint
            End Get
        End Property

        Public ReadOnly Property SignalStrength As SignalStrength
            Get
                ' The strength is a fixed value, not a measurement: Excellent once a network name
                ' has been set, and NoSignal before any is set or after RemoveWirelessSettings.
                Return New SignalStrength With {.Strength = If(_accessPoint = "", StrengthType.NoSignal, StrengthType.Excellent)}
            End Get
        End Property

        Public Sub RemoveWirelessSettings(ByVal name As String)
            _accessPoint = ""
        End Sub

        ''' <summary>
        ''' Only the network name is stored here, and no adapter is configured;
        ''' AssociatedAccessPoint and SignalStrength simply read it back.
        ''' </summary>
        Public Sub SetWirelessSettings(ByVal ssid As String)
            _accessPoint = ssid
        End Sub

        ''' <summary>
        ''' Rebinding does nothing in this stub, and the stored network name is unchanged
        ''' afterwards.
        ''' </summary>
        Public Sub RebindAdapter()
        End Sub
    End Class

    Public Class Networking
        Public Shared Function GetAdapters() As List(Of Adapter)
            Return New List(Of Adapter) From {New Adapter}
        End Function
    End Class
End Namespace
