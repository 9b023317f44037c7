''' <summary>
''' Holds a battery and power status record whose fields are laid out in declaration order, so it
''' can be marshalled to or from unmanaged memory with exactly that byte sequence. Each run of four
''' bytes, counting the reserved ones, comes before a run of 32-bit unsigned values; reordering or
''' retyping any field changes the layout.
''' </summary>
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
Public Class SYSTEM_POWER_STATUS_EX2
    Public ACLineStatus As Byte
    Public BatteryFlag As Byte
    Public BatteryLifePercent As Byte
    Public Reserved1 As Byte
    Public BatteryLifeTime As UInt32
    Public BatteryFullLifeTime As UInt32
    Public Reserved2 As Byte
    Public BackupBatteryFlag As Byte
    Public BackupBatteryLifePercent As Byte
    Public Reserved3 As Byte
    Public BackupBatteryLifeTime As UInt32
    Public BackupBatteryFullLifeTime As UInt32
    Public BatteryVoltage As UInt32
    Public BatteryCurrent As UInt32
    Public BatteryAverageCurrent As UInt32
    Public BatteryAverageInterval As UInt32
    Public BatterymAHourConsumed As UInt32
    Public BatteryTemperature As UInt32
    Public BackupBatteryVoltage As UInt32
    Public BatteryChemistry As Byte
End Class
