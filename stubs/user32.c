/* Stand-in for Windows' user32: only RegisterHotKey and UnregisterHotKey, which EvoKey
 * declares. It keeps the registrations of this process so that a combination is held by one
 * registration at a time, as on Windows. No keyboard is watched and no WM_HOTKEY is sent. */
#include <stdint.h>
#include <stdlib.h>

typedef struct { intptr_t hwnd; int32_t id, modifiers, key; } Registration;

static Registration *registrations;
static size_t count, capacity;

int32_t RegisterHotKey(intptr_t hwnd, int32_t id, int32_t modifiers, int32_t key)
{
    size_t i;
    for (i = 0; i < count; i++)
        if (registrations[i].modifiers == modifiers && registrations[i].key == key)
            return 0;
    if (count == capacity) {
        size_t grown = capacity ? capacity * 2 : 16;
        Registration *moved = realloc(registrations, grown * sizeof *moved);
        if (!moved)
            return 0;
        registrations = moved;
        capacity = grown;
    }
    registrations[count].hwnd = hwnd;
    registrations[count].id = id;
    registrations[count].modifiers = modifiers;
    registrations[count].key = key;
    count++;
    return 1;
}

int32_t UnregisterHotKey(intptr_t hwnd, int32_t id)
{
    size_t i = 0, dropped = 0;
    while (i < count) {
        if (registrations[i].hwnd == hwnd && registrations[i].id == id) {
            registrations[i] = registrations[--count];
            dropped++;
        } else {
            i++;
        }
    }
    return dropped > 0;
}
