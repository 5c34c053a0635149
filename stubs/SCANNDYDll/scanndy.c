/* Stand-in for the native SCANNDYDll.dll that the SmartSCANNDY driver (002) declares as
   "lib\SCANNDYDll.dll" (Mono's dllmap in ScannerSmartSCANNDY.dll.config points it here).
   It plays the device at COM<n> from the folder $SCANNDY_DATA/COM<n>: scans.txt holds one record
   a line as the device sends it ("yyyy.MM.dd HH:mm:ss;barcode"), config.txt one configuration
   field a line ("page.index=value", 2.16 the device clock yyyymmddhhmmss). No folder: no device. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

enum { DR_Ok = 1, DR_NotPresent = 5, DR_IllegalCmd = 7, DR_NoPage = 12, DR_IllegalIndex = 16, DR_NoInit = 17, DR_NoInterface = 101 };
static char dir[512], cfg[5][64][201];
static int ready;
/* Each field's fixed width in bytes, as the driver's buffers take it. */
static const unsigned char width[5][64] = {
    [1] = { [5 ... 41] = 1, [10] = 3, [11] = 3, [13] = 3, [14] = 3, [29] = 3, [36] = 3, [37] = 3 },
    [2] = { [2] = 4, 3, 1, 3, [11] = 20, 8, 8, 1, 1, 15, 6, 12, 12, 3, 4 },
    [3] = { [1] = 200, 3, 200, 1, 1, 1 },
    [4] = { [1] = 4, 200 } };

int cfgData(const char *name, int write);

static FILE *file(const char *name, const char *mode)
{
    char p[600];
    snprintf(p, sizeof p, "%s/%s", dir, name);
    return fopen(p, mode);
}

/* Copies record n (1-based) into out; returns the number of records when n is 0. */
static int record(int n, char *out)
{
    char l[256];
    int i = 0;
    FILE *f = file("scans.txt", "r");
    while (f && fgets(l, sizeof l, f))
    {
        l[strcspn(l, "\r\n")] = 0;
        if (*l && ++i == n) { strncpy(out, l, 200); break; }
    }
    if (f) fclose(f);
    return i;
}

int initSCANNDYDll(int com, int baud, const char *para)
{
    FILE *f;
    snprintf(dir, sizeof dir, "%s/COM%d", getenv("SCANNDY_DATA") ? getenv("SCANNDY_DATA") : ".", com);
    if (!(f = file("scans.txt", "r"))) return DR_NoInterface;
    fclose(f);
    ready = 1;
    cfgData(NULL, 0); /* the device's configuration, for setCfgData as for getCfgData */
    return DR_Ok;
}

void exitSCANNDYDll(void) { ready = 0; }

int isSCANNDYConnected(const char *name) { return ready ? DR_Ok : DR_NoInit; }

int getProgress(const char *name, int mem, int *current, int *max) { return ready ? DR_Ok : DR_NoInit; }

int setSCANNDYCommand(const char *name, int cmd, int *data, const char *add1, const char *add2)
{
    if (!ready) return DR_NoInit;
    switch (cmd)
    {
    case 104: case 123: case 131: return DR_Ok;           /* memory page, logout, login */
    case 32: *data = record(0, NULL); return DR_Ok;     /* number of records */
    case 33: fclose(file("scans.txt", "w")); return DR_Ok; /* erase records */
    default: return DR_IllegalCmd;
    }
}

int getSCANNDYData(const char *name, int mem, int num, char *buf)
{
    if (!ready) return DR_NoInit;
    if (num < 1) return DR_IllegalIndex;
    return record(0, NULL) >= num && record(num, buf) ? DR_Ok : DR_NoPage;
}

/* write 0 loads the device's configuration into the DLL, 1 writes it back. */
int cfgData(const char *name, int write)
{
    char l[256];
    int p, i;
    FILE *f = file("config.txt", write ? "w" : "r");
    if (!ready || !f) return DR_NoInit;
    if (write)
    {
        for (p = 1; p < 5; p++)
            for (i = 1; i < 64; i++)
                if (*cfg[p][i]) fprintf(f, "%d.%d=%s\n", p, i, cfg[p][i]);
    }
    else
    {
        memset(cfg, 0, sizeof cfg);
        while (fgets(l, sizeof l, f))
            if (sscanf(l, "%d.%d=", &p, &i) == 2 && p > 0 && p < 5 && i > 0 && i < 64)
            {
                l[strcspn(l, "\r\n")] = 0;
                strncpy(cfg[p][i], strchr(l, '=') + 1, 200);
            }
    }
    fclose(f);
    return DR_Ok;
}

int getCfgData(const char *name, int page, int num, char *buf)
{
    if (page < 1 || page > 4 || num < 1 || num > 63 || !*cfg[page][num]) return DR_NotPresent;
    strncpy(buf, cfg[page][num], width[page][num]);
    return DR_Ok;
}

int setCfgData(const char *name, int page, int num, const char *buf)
{
    if (page < 1 || page > 4 || num < 1 || num > 63 || !width[page][num]) return DR_NotPresent;
    memset(cfg[page][num], 0, sizeof cfg[page][num]);
    strncpy(cfg[page][num], buf, width[page][num]);
    return DR_Ok;
}
