/* Stand-in for the cockpit IO host's SYSBoard_Plugin.dll: the host's side of the calls that the
 * PhidgetsIO plug-in makes. Each board that registers gets a new id, counting from 1, and every
 * call received is written as one line naming the board's id, to the file that the environment
 * variable SYSBOARD_PLUGIN_LOG names, or else to standard output. Log and message calls carry no
 * id and are put down to the board registered last. */
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

static uint16_t board_count;

static void record(const char *format, ...)
{
    const char *path = getenv("SYSBOARD_PLUGIN_LOG");
    FILE *out = path && *path ? fopen(path, "a") : stdout;
    va_list args;
    if (!out)
        return;
    va_start(args, format);
    vfprintf(out, format, args);
    va_end(args);
    fputc('\n', out);
    if (out == stdout)
        fflush(out);
    else
        fclose(out);
}

/* 0 for a registered board, -1 for an id that no board was given */
static int16_t known(uint16_t id)
{
    return id >= 1 && id <= board_count ? 0 : -1;
}

uint16_t IO_Initialize_STDCALL(const char *id, const char *type, const char *desc,
    uint16_t switch_count, uint16_t output_count, uint16_t analogue_count, uint16_t servo_count,
    uint16_t seg_count, uint16_t switch_start, uint16_t switch_end, uint16_t output_start,
    uint16_t output_end, uint16_t analogue_start, uint16_t analogue_end, uint16_t servo_start,
    uint16_t servo_end)
{
    record("init id=%u name=%s type=%s desc=%s switches=%u outputs=%u analogues=%u servos=%u "
        "7seg=%u switch=%u-%u output=%u-%u analogue=%u-%u servo=%u-%u",
        ++board_count, id ? id : "", type ? type : "", desc ? desc : "", switch_count,
        output_count, analogue_count, servo_count, seg_count, switch_start, switch_end, output_start, output_end,
        analogue_start, analogue_end, servo_start, servo_end);
    return board_count;
}

int16_t IO_Process_Switch_STDCALL(uint16_t id, uint16_t sw, uint16_t direction)
{
    record("switch id=%u switch=%u state=%u", id, sw, direction);
    return known(id);
}

int16_t IO_Process_Analogue_STDCALL(uint16_t id, int32_t axis, int32_t value)
{
    record("analogue id=%u axis=%d value=%d", id, axis, value);
    return known(id);
}

int16_t IO_Finalize_STDCALL(uint16_t id)
{
    record("finalize id=%u", id);
    return known(id);
}

void IO_Log_STDCALL(int32_t level, const char *msg)
{
    record("log id=%u level=%d msg=%s", board_count, level, msg ? msg : "");
}

void IO_MSG_EVENT_STDCALL(int32_t msg, double data)
{
    record("msg id=%u event=%d data=%g", board_count, msg, data);
}
