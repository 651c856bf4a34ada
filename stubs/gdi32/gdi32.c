/* Stands in for the Windows gdi32.dll, with the two functions TellaTo.Controls' Win32 class
 * imports (SelectObject, GetOutlineTextMetricsA); on Mono "gdi32" maps to libgdiplus, which has
 * neither. It keeps the selected object and answers the metrics call with a zeroed
 * OUTLINETEXTMETRICA whose size field alone is filled: it has no PANOSE data of its own. */
#include <string.h>

/* sizeof(OUTLINETEXTMETRICA) on 64-bit, with no names after it. */
#define OTM_SIZE 232

static void *selected;

void *SelectObject(void *hdc, void *obj)
{
    void *prev = selected;
    selected = obj;
    return prev;
}

unsigned int GetOutlineTextMetricsA(void *hdc, unsigned int cbData, void *otm)
{
    if (selected == NULL)
        return 0;
    if (otm == NULL)
        return OTM_SIZE;
    if (cbData < OTM_SIZE)
        return 0;
    memset(otm, 0, OTM_SIZE);
    *(unsigned int *)otm = OTM_SIZE;
    return 1;
}
