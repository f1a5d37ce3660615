/*
 * Stand-in for user32.dll (and GetDeviceCaps of gdi32.dll), the Windows calls the program makes
 * through Zenvitor.WinAPI.User32 (005_Zenvitor/src/Zenvitor/AudioRecorder/WinAPI/User32.cs).
 * Mono loads it as libuser32.so beside Zenvitor.exe (gdi32 through a dllmap in its .config).
 * The screen reports 96 DPI (no scaling). Hotkeys are kept in a table: one key combination
 * belongs to one registration, as on Windows, so a second RegisterHotKey for a combination in
 * use fails. No WM_HOTKEY is ever posted: this machine has no global keyboard hook.
 */
#include <stdint.h>

#define MAX_HOTKEYS 64

struct hotkey { void *hwnd; int id; unsigned mods, vk; int used; };
static struct hotkey table[MAX_HOTKEYS];

int SetProcessDPIAware(void) { return 1; }

void *GetDC(void *hwnd) { (void)hwnd; return (void *)(intptr_t)1; }

int ReleaseDC(void *hwnd, void *hdc) { (void)hwnd; return hdc != 0; }

/* 88 = LOGPIXELSX, 90 = LOGPIXELSY; other indexes are not asked for and give 0. */
int GetDeviceCaps(void *hdc, int index)
{
    if (hdc == 0) return 0;
    return (index == 88 || index == 90) ? 96 : 0;
}

int RegisterHotKey(void *hwnd, int id, unsigned mods, unsigned vk)
{
    int i, free_slot = -1;
    for (i = 0; i < MAX_HOTKEYS; i++) {
        if (!table[i].used) { if (free_slot < 0) free_slot = i; continue; }
        if (table[i].mods == mods && table[i].vk == vk) return 0;
        if (table[i].hwnd == hwnd && table[i].id == id) free_slot = i;
    }
    if (free_slot < 0) return 0;
    table[free_slot] = (struct hotkey){ hwnd, id, mods, vk, 1 };
    return 1;
}

int UnregisterHotKey(void *hwnd, int id)
{
    int i;
    for (i = 0; i < MAX_HOTKEYS; i++)
        if (table[i].used && table[i].hwnd == hwnd && table[i].id == id) { table[i].used = 0; return 1; }
    return 0;
}
