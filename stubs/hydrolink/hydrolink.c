/*
 * Stand-in for the native hydrolink.dll (WASP hydrodynamic linkage), which cannot be had: the
 * entry points that clsHydroLink reaches when it opens and reads a .hyd file, over a plain text
 * layout of this project's own:
 *
 *   HYDROLINK
 *   year month day hour minute second              seed moment
 *   segments constants flowpaths moments descriptions
 *   one line per description
 *   one line per segment name
 *   one line of segment-constant types (0 volume, 1 depth, 2 velocity, 3 temperature, 4 salinity)
 *   one line "from to direction" per flow path
 *   per moment: a line "year month day hour minute second", then a line per segment holding
 *   one value per constant
 *
 * Reading goes forward only: each _hlmomentcomplete loads the next moment. Every call sets
 * *errcode (0 on success); on failure _hlgetlasterror returns the reason.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAXFILES 64
#define LINELEN 512

typedef struct {
    FILE *fp;
    unsigned seed[6], moment[6];
    unsigned nsegs, nconsts, nfps, nmoments, ndescs, language;
    int loaded;             /* index of the moment in values, -1 before the first */
    char **descs, **segnames;
    unsigned *consttypes, *fps;
    float *values;          /* [const][segment] of the loaded moment */
} hydfile;

static hydfile *files[MAXFILES];
static char lasterror[LINELEN] = "";
static unsigned debugmode = 0;

static void fail(unsigned *errcode, unsigned code, const char *msg, const char *arg)
{
    snprintf(lasterror, sizeof lasterror, "%s%s", msg, arg ? arg : "");
    *errcode = code;
}

static hydfile *get(unsigned *handle, unsigned *errcode)
{
    if (*handle == 0 || *handle > MAXFILES || !files[*handle - 1]) {
        fail(errcode, 1, "Invalid file handle", NULL);
        return NULL;
    }
    *errcode = 0;
    return files[*handle - 1];
}

static char *readline(FILE *fp)
{
    char buf[LINELEN];
    if (!fgets(buf, sizeof buf, fp)) return NULL;
    buf[strcspn(buf, "\r\n")] = 0;
    return strdup(buf);
}

static void freefile(hydfile *h)
{
    unsigned i;
    if (h->fp) fclose(h->fp);
    for (i = 0; h->descs && i < h->ndescs; i++) free(h->descs[i]);
    for (i = 0; h->segnames && i < h->nsegs; i++) free(h->segnames[i]);
    free(h->descs); free(h->segnames); free(h->consttypes); free(h->fps); free(h->values);
    free(h);
}

static int readheader(hydfile *h)
{
    char tag[16];
    unsigned i;
    if (fscanf(h->fp, "%15s", tag) != 1 || strcmp(tag, "HYDROLINK") != 0) return 0;
    for (i = 0; i < 6; i++) if (fscanf(h->fp, "%u", &h->seed[i]) != 1) return 0;
    if (fscanf(h->fp, "%u %u %u %u %u", &h->nsegs, &h->nconsts, &h->nfps, &h->nmoments, &h->ndescs) != 5) return 0;
    free(readline(h->fp));
    h->descs = calloc(h->ndescs + 1, sizeof(char *));
    h->segnames = calloc(h->nsegs + 1, sizeof(char *));
    for (i = 0; i < h->ndescs; i++) if (!(h->descs[i] = readline(h->fp))) return 0;
    for (i = 0; i < h->nsegs; i++) if (!(h->segnames[i] = readline(h->fp))) return 0;
    h->consttypes = calloc(h->nconsts + 1, sizeof(unsigned));
    for (i = 0; i < h->nconsts; i++) if (fscanf(h->fp, "%u", &h->consttypes[i]) != 1) return 0;
    h->fps = calloc(3 * h->nfps + 1, sizeof(unsigned));
    for (i = 0; i < 3 * h->nfps; i++) if (fscanf(h->fp, "%u", &h->fps[i]) != 1) return 0;
    h->values = calloc((size_t)h->nconsts * h->nsegs + 1, sizeof(float));
    return 1;
}

void _hlgetlasterror(char *message)
{
    strcpy(message, lasterror);
}

void _hlsetdebug(unsigned *hl_debug) { debugmode = *hl_debug; }

void _hlgetdebug(unsigned *hl_debug) { *hl_debug = debugmode; }

void _hlopen(char *filename, unsigned *mode, unsigned *handle, unsigned *errcode)
{
    unsigned slot;
    hydfile *h;
    if (*mode != 0) { fail(errcode, 2, "Only reading is supported: ", filename); return; }
    for (slot = 0; slot < MAXFILES && files[slot]; slot++);
    if (slot == MAXFILES) { fail(errcode, 3, "Too many open files", NULL); return; }
    h = calloc(1, sizeof *h);
    h->loaded = -1;
    if (!(h->fp = fopen(filename, "r"))) { free(h); fail(errcode, 4, "Unable to open file: ", filename); return; }
    if (!readheader(h)) { freefile(h); fail(errcode, 5, "File is not in the expected format: ", filename); return; }
    files[slot] = h;
    *handle = slot + 1;
    *errcode = 0;
}

void _hlclose(unsigned *handle, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    freefile(h);
    files[*handle - 1] = NULL;
}

void _hlsetlanguage(unsigned *handle, unsigned *language, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (h) h->language = *language;
}

void _hlgetlanguage(unsigned *handle, unsigned *language, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (h) *language = h->language;
}

void _hlgetnumdescriptions(unsigned *handle, unsigned *numdesc, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (h) *numdesc = h->ndescs;
}

void _hlgetdescription(unsigned *handle, unsigned *index, unsigned *id, char *description, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    if (*index >= h->ndescs) { fail(errcode, 6, "Description index out of range", NULL); return; }
    *id = *index;
    strcpy(description, h->descs[*index]);
}

static void putmoment(unsigned *t, unsigned *month, unsigned *day, unsigned *year, unsigned *hour, unsigned *minute, unsigned *second)
{
    *year = t[0]; *month = t[1]; *day = t[2]; *hour = t[3]; *minute = t[4]; *second = t[5];
}

void _hlgetseedmoment(unsigned *handle, unsigned *month, unsigned *day, unsigned *year, unsigned *hour, unsigned *minute, unsigned *second, float *elapsed_days, char *description, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    putmoment(h->seed, month, day, year, hour, minute, second);
    *elapsed_days = 0;
    strcpy(description, "Seed moment");
}

void _hlgetcurrentmoment(unsigned *handle, unsigned *month, unsigned *day, unsigned *year, unsigned *hour, unsigned *minute, unsigned *second, float *elapsed_days, char *description, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    if (h->loaded < 0) { fail(errcode, 7, "No moment has been read", NULL); return; }
    putmoment(h->moment, month, day, year, hour, minute, second);
    *elapsed_days = 0;
    sprintf(description, "Moment %d", h->loaded);
}

void _hlgetvartimestep(unsigned *handle, unsigned *vartimestep, unsigned *errcode)
{
    /* every moment carries its own time, so the current moment is read from the file */
    if (get(handle, errcode)) *vartimestep = 1;
}

void _hlgetnumsegments(unsigned *handle, unsigned *numsegs, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (h) *numsegs = h->nsegs;
}

void _hlgetsegname(unsigned *handle, unsigned *segment_index, char *segname, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    if (*segment_index >= h->nsegs) { fail(errcode, 6, "Segment index out of range", NULL); return; }
    strcpy(segname, h->segnames[*segment_index]);
}

void _hlgetnumflowpaths(unsigned *handle, unsigned *numfp, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (h) *numfp = h->nfps;
}

void _hlgetflowpath(unsigned *handle, unsigned *flow_index, unsigned *from_seg, unsigned *to_seg, unsigned *direction, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    if (*flow_index >= h->nfps) { fail(errcode, 6, "Flow path index out of range", NULL); return; }
    *from_seg = h->fps[3 * *flow_index];
    *to_seg = h->fps[3 * *flow_index + 1];
    *direction = h->fps[3 * *flow_index + 2];
}

void _hlgetnumsegconsts(unsigned *handle, unsigned *numsc, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (h) *numsc = h->nconsts;
}

void _hlgetsegconsttype(unsigned *handle, unsigned *sc_index, unsigned *sc_type, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    if (*sc_index >= h->nconsts) { fail(errcode, 6, "Segment constant index out of range", NULL); return; }
    *sc_type = h->consttypes[*sc_index];
}

void _hlgetseginfo(unsigned *handle, unsigned *segconst_index, float *values, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (!h) return;
    if (*segconst_index >= h->nconsts) { fail(errcode, 6, "Segment constant index out of range", NULL); return; }
    if (h->loaded < 0) { fail(errcode, 7, "No moment has been read", NULL); return; }
    memcpy(values, h->values + (size_t)*segconst_index * h->nsegs, h->nsegs * sizeof(float));
}

void _hlmomentcomplete(unsigned *handle, unsigned *errcode)
{
    unsigned i, s, c;
    hydfile *h = get(handle, errcode);
    if (!h) return;
    if (h->loaded + 1 >= (int)h->nmoments) { fail(errcode, 8, "No more moments in the file", NULL); return; }
    for (i = 0; i < 6; i++)
        if (fscanf(h->fp, "%u", &h->moment[i]) != 1) { fail(errcode, 5, "File ends or is malformed in a moment", NULL); return; }
    for (s = 0; s < h->nsegs; s++)
        for (c = 0; c < h->nconsts; c++)
            if (fscanf(h->fp, "%f", &h->values[(size_t)c * h->nsegs + s]) != 1) { fail(errcode, 5, "File ends or is malformed in a moment", NULL); return; }
    h->loaded++;
}

void _hlgetnummoments(unsigned *handle, unsigned *num_moments, unsigned *errcode)
{
    hydfile *h = get(handle, errcode);
    if (h) *num_moments = h->nmoments;
}

void _hlgetcompfact(unsigned *handle, float *value, unsigned *errcode)
{
    /* values are stored whole, uncompressed */
    if (get(handle, errcode)) *value = 1.0f;
}
