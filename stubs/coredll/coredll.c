/* Stand-in for coredll.dll, the Windows CE system library of the handheld (a device that cannot be
   had here). Built with gcc into libcoredll.so next to ZenvaVio.exe; mono resolves "coredll.dll" to
   it. Only the functions ZenvaVio calls. It never changes this machine's clock. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct {
    uint8_t ACLineStatus, BatteryFlag, BatteryLifePercent, Reserved1;
    uint32_t BatteryLifeTime, BatteryFullLifeTime;
    uint8_t Reserved2, BackupBatteryFlag, BackupBatteryLifePercent, Reserved3;
    uint32_t BackupBatteryLifeTime, BackupBatteryFullLifeTime, BatteryVoltage, BatteryCurrent,
        BatteryAverageCurrent, BatteryAverageInterval, BatterymAHourConsumed, BatteryTemperature,
        BackupBatteryVoltage;
    uint8_t BatteryChemistry;
} SYSTEM_POWER_STATUS_EX2;

/* The wireless adapter is this machine's network: it is always powered. The request succeeds:
   ERROR_SUCCESS (0), as on the device. */
int DevicePowerNotify(const void *name, int state, int flags) { return 0; }

/* Battery level: ZENVAVIO_BATTERY (percent) if set, else this machine's battery, else full. */
static int battery_percent(int *on_ac) {
    const char *env = getenv("ZENVAVIO_BATTERY");
    int pct = 100;
    *on_ac = 1;
    if (env && *env) { *on_ac = 0; return atoi(env); }
    FILE *f = fopen("/sys/class/power_supply/BAT0/capacity", "r");
    if (f) {
        if (fscanf(f, "%d", &pct) != 1) pct = 100;
        fclose(f);
        *on_ac = 0;
    }
    return pct;
}

uint32_t GetSystemPowerStatusEx2(SYSTEM_POWER_STATUS_EX2 *s, uint32_t len, int update) {
    SYSTEM_POWER_STATUS_EX2 v;
    int on_ac;
    memset(&v, 0, sizeof v);
    v.BatteryLifePercent = (uint8_t)battery_percent(&on_ac);
    v.ACLineStatus = (uint8_t)on_ac;
    v.BatteryFlag = v.BatteryLifePercent <= 25 ? 2 : 1; /* low : high */
    v.BatteryLifeTime = v.BatteryFullLifeTime = 0xFFFFFFFF; /* unknown */
    v.BackupBatteryLifeTime = v.BackupBatteryFullLifeTime = 0xFFFFFFFF;
    if (len > sizeof v) len = sizeof v;
    memcpy(s, &v, len);
    return len;
}

/* The device takes the register's time; this machine keeps its own clock: nothing is set. */
int SetLocalTime(const void *time) { return 0; }
