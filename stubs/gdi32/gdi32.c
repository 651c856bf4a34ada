/* Stands in for the Windows gdi32.dll, with the three functions TellaTo.Controls imports
 * (SelectObject, DeleteObject, GetOutlineTextMetricsA); on Mono "gdi32" maps to libgdiplus, which
 * has none of them. It keeps the selected object: on Mono, Font.ToHfont() hands over libgdiplus'
 * font, which the Font itself frees, so DeleteObject has nothing to release.
 * The metrics call answers with an OUTLINETEXTMETRICA that holds the size field and the font's
 * PANOSE bytes, read from the OS/2 table of the file fontconfig matches to the font's family
 * name; a font without an OS/2 table keeps zeroes. */
#include <string.h>
#include <fontconfig/fontconfig.h>
#include <ft2build.h>
#include FT_FREETYPE_H
#include FT_TRUETYPE_TABLES_H

/* sizeof(OUTLINETEXTMETRICA) on 64-bit, with no names after it. */
#define OTM_SIZE 232
/* Offset of otmPanoseNumber: otmSize, the 56-byte TEXTMETRICA and otmFiller come before it. */
#define OTM_PANOSE 61
/* LF_FACESIZE, the length of a family name buffer in WCHARs. */
#define FACE_SIZE 32

/* From libgdiplus (which ships no headers): a font's family and the family's name. */
int GdipGetFamily(void *font, void **family);
int GdipGetFamilyName(void *family, unsigned short name[FACE_SIZE], unsigned short language);
int GdipDeleteFontFamily(void *family);

static void *selected;

void *SelectObject(void *hdc, void *obj)
{
    void *prev = selected;
    selected = obj;
    return prev;
}

int DeleteObject(void *obj)
{
    return obj != NULL;
}

/* Writes the family name of libgdiplus' font into utf8 as UTF-8; 0 if it has none. */
static int FamilyName(void *font, FcChar8 *utf8, int size)
{
    void *family = NULL;
    unsigned short name[FACE_SIZE];
    int i, n = 0;

    if (GdipGetFamily(font, &family) != 0)
        return 0;
    memset(name, 0, sizeof(name));
    if (GdipGetFamilyName(family, name, 0) != 0)
        name[0] = 0;
    GdipDeleteFontFamily(family);
    for (i = 0; i < FACE_SIZE && name[i] != 0 && n + 6 < size; i++)
        n += FcUcs4ToUtf8(name[i], utf8 + n);
    utf8[n] = 0;
    return n;
}

/* Copies the 10 PANOSE bytes of the file fontconfig matches to the family into panose. */
static void ReadPanose(const FcChar8 *familyName, unsigned char *panose)
{
    FcPattern *pattern, *match;
    FcResult result;
    FcChar8 *file;
    int index = 0;
    FT_Library library;
    FT_Face face;
    TT_OS2 *os2;

    pattern = FcPatternCreate();
    FcPatternAddString(pattern, FC_FAMILY, familyName);
    FcConfigSubstitute(NULL, pattern, FcMatchPattern);
    FcDefaultSubstitute(pattern);
    match = FcFontMatch(NULL, pattern, &result);
    FcPatternDestroy(pattern);
    if (match == NULL)
        return;
    if (FcPatternGetString(match, FC_FILE, 0, &file) == FcResultMatch && FT_Init_FreeType(&library) == 0)
    {
        FcPatternGetInteger(match, FC_INDEX, 0, &index);
        if (FT_New_Face(library, (const char *)file, index, &face) == 0)
        {
            os2 = (TT_OS2 *)FT_Get_Sfnt_Table(face, FT_SFNT_OS2);
            if (os2 != NULL)
                memcpy(panose, os2->panose, 10);
            FT_Done_Face(face);
        }
        FT_Done_FreeType(library);
    }
    FcPatternDestroy(match);
}

unsigned int GetOutlineTextMetricsA(void *hdc, unsigned int cbData, void *otm)
{
    FcChar8 familyName[FACE_SIZE * 6 + 1];

    if (selected == NULL)
        return 0;
    if (otm == NULL)
        return OTM_SIZE;
    if (cbData < OTM_SIZE)
        return 0;
    memset(otm, 0, OTM_SIZE);
    *(unsigned int *)otm = OTM_SIZE;
    if (FamilyName(selected, familyName, sizeof(familyName)) > 0)
        ReadPanose(familyName, (unsigned char *)otm + OTM_PANOSE);
    return 1;
}
