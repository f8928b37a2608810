/* Stand-in for the meter device (glucose, blood-pressure or thermometer meter): a console program
   that opens a pseudo-terminal and answers the frames of the 003 drivers,
   51 CMD D0 D1 D2 D3 A3 [CS] -> 51 CMD R0 R1 R2 R3 A5 [CS], CS = low 8 bits of the sum of the 7 bytes.
   Usage: metersim PROJECT READINGS [SUBMODEL [USERS]]   e.g. metersim 4238 readings.txt */
#define _GNU_SOURCE
#include <fcntl.h>
#include <poll.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

typedef struct { long key; unsigned char b[8]; } rec_t;
static rec_t rec[4096];
static int fd, nrec, proj, sub = 1, users = 1;
static unsigned char mem[65538], buf[64];
static int n;
static time_t off; /* meter clock = real time + off, read as UTC */
enum { CAP = 500 };

static void put16(int a, int v) { mem[a] = v; mem[a + 1] = v >> 8; }
static void pdate(unsigned char *b, int y, int mo, int d, int h, int mi) {
  b[0] = (mo & 7) << 5 | d; b[1] = (y - 2000) << 1 | mo >> 3; b[2] = mi; b[3] = h;
}
static int bydate(const void *a, const void *b) { /* newest first: index 0 = newest */
  long x = ((const rec_t *)a)->key, y = ((const rec_t *)b)->key; return (x < y) - (x > y);
}

/* lines: bg DATE TIME VALUE [TYPE [SLOT]] | bp DATE TIME SYS DIA PULSE | temp DATE TIME OBJ [AMBIENT [TYPE]] */
static void load(const char *path, const char *kinds) {
  FILE *f = fopen(path, "r"); char l[256], k[16]; int y, mo, d, h, mi; double v[3];
  if (!f) { perror(path); exit(1); }
  while (fgets(l, sizeof l, f) && nrec < 4096) {
    v[1] = v[2] = 0;
    int c = sscanf(l, "%15s %d/%d/%d %d:%d %lf %lf %lf", k, &y, &mo, &d, &h, &mi, v, v + 1, v + 2);
    char w[20]; snprintf(w, sizeof w, " %s ", k);
    if (c < 7 || !strstr(kinds, w)) continue;
    rec_t *r = &rec[nrec++]; unsigned char *b = r->b;
    r->key = ((((y * 13L + mo) * 32 + d) * 24 + h) * 60) + mi;
    pdate(b, y, mo, d, h, mi);
    if (k[1] == 'g') { /* BloodGlucose.cs: [4][5] value, [6] BloodParameter2, [7] BloodParameter1 */
      b[4] = (int)v[0]; b[5] = (int)v[0] >> 8; b[6] = v[1]; b[7] = v[2];
    } else if (k[1] == 'p') { /* BloodPressure.cs: sys, MAP, dia, pulse; byte 2 bit 7 = pressure (Td3213) */
      int s = v[0], di = v[1]; b[2] |= 0x80; b[4] = s; b[5] = di + (s - di) / 3; b[6] = di; b[7] = v[2];
    } else { /* Temperature.cs: object, ambient in 0.1 degrees; type bits 0-1 in byte 2, bit 2 in byte 3 */
      int o = v[0] * 10 + .5, a = (c > 7 ? v[1] : 25) * 10 + .5, t = v[2];
      b[4] = o; b[5] = o >> 8; b[6] = a; b[7] = a >> 8; b[2] |= (t & 3) << 6; b[3] |= (t >> 2 & 1) << 5;
    }
  }
  fclose(f);
  qsort(rec, nrec, sizeof *rec, bydate);
}

static int fill(int ms) {
  struct pollfd p = { fd, POLLIN, 0 }; int r;
  if (poll(&p, 1, ms) <= 0 || (r = read(fd, buf + n, sizeof buf - n)) <= 0) return 0;
  n += r; return r;
}
static void drop(int k) { memmove(buf, buf + k, n -= k); }
static int sum(unsigned char *f) { int s = 0; for (int i = 0; i < 7; i++) s += f[i]; return s & 0xFF; }
static void hex(const char *t, unsigned char *f, int k) {
  fprintf(stderr, "%s", t); for (int i = 0; i < k; i++) fprintf(stderr, " %02X", f[i]); fprintf(stderr, "\n");
}

static void answer(unsigned char *q, int cs) {
  unsigned char r[8] = { 0x51, q[1], 0, 0, 0, 0, 0xA5, 0 }, *d = r + 2;
  int a = q[2] | q[3] << 8, v; time_t t = time(0) + off; struct tm m;
  hex(cs ? "rx+cs" : "rx   ", q, 7);
  gmtime_r(&t, &m);
  switch (q[1]) {
  case 0x22: memcpy(d, q + 2, 2); d[2] = mem[a]; d[3] = mem[a + 1]; break; /* read memory word */
  case 0x32: /* write memory word; the record count words cleared = readings cleared */
    mem[a] = q[4]; mem[a + 1] = q[5]; memcpy(d, q + 2, 4);
    if (a == 0xFC || a == 0x3A || a == 0x94) nrec = 0;
    break;
  case 0xBD: memcpy(d, q + 2, 4); break; /* unlock */
  case 0x24: d[0] = proj; d[1] = proj >> 8; d[2] = sub; d[3] = users; break; /* model info */
  case 0x2B: /* record count, total slots; 4255/4240 give the newest index (0xFFFF = none) */
    v = (proj == 0x4255 || proj == 0x4240) ? (nrec ? nrec - 1 : 0xFFFF) : nrec;
    d[0] = v; d[1] = v >> 8; d[2] = CAP & 0xFF; d[3] = CAP >> 8;
    break;
  case 0x25: case 0x26: /* record halves, index 0 = newest; past the end an empty record */
    memset(d, 0xFF, 4); if (a < nrec) memcpy(d, rec[a].b + (q[1] == 0x26) * 4, 4); break;
  case 0x23: pdate(d, m.tm_year + 1900, m.tm_mon + 1, m.tm_mday, m.tm_hour, m.tm_min); break;
  case 0x33: /* set clock: kept from now on, advancing with real time */
    m.tm_mday = q[2] & 0x1F; m.tm_mon = (q[2] >> 5 | (q[3] & 1) << 3) - 1; m.tm_year = (q[3] >> 1) + 100;
    m.tm_min = q[4] & 0x3F; m.tm_hour = q[5] & 0x1F; m.tm_sec = 0;
    off = timegm(&m) - time(0); memcpy(d, q + 2, 4);
    break;
  case 0x29: pdate(d, 2020, 1, 15, 0, 0); d[2] = 1; d[3] = 40; break; /* firmware date, mask, rev */
  case 0x27: d[0] = 0x78; d[1] = 0x56; d[2] = 0x34; d[3] = 0x12; break; /* serial number low */
  case 0x28: d[0] = proj; d[1] = proj >> 8; break;                     /* serial number high */
  case 0x52: nrec = 0; memcpy(d, q + 2, 4); break;                    /* clear readings */
  case 0x50: fprintf(stderr, "power off (no reply)\n"); return;
  case 0x2F: /* measuring range of a blood type (A2 T): low, high as GenBgmMeter reads them */
    if (q[2] == 0xA2 && q[3] < 7) {
      static const unsigned char rg[7][2] = { { 2, 60 }, { 3, 240 }, { 30, 200 }, { 10, 40 }, { 68, 240 }, { 3, 198 }, { 0, 99 } };
      d[0] = 0xA2; d[1] = q[3]; d[2] = rg[q[3]][0]; d[3] = rg[q[3]][1]; break;
    } /* fall through */
  default: fprintf(stderr, "unknown command (no reply)\n"); return;
  }
  r[7] = sum(r);
  hex(cs ? "tx+cs" : "tx   ", r, cs ? 8 : 7);
  if (write(fd, r, cs ? 8 : 7) < 0) perror("write");
}

int main(int argc, char **argv) {
  if (argc < 3) { fprintf(stderr, "usage: %s PROJECT READINGS [SUBMODEL [USERS]]\n", argv[0]); return 2; }
  char *p = argv[1] + (strlen(argv[1]) > 4 ? 2 : 0); /* "TD4238" or "4238" */
  proj = strtol(p, 0, 16); /* 4238 -> R0 0x38, R1 0x42 */
  if (argc > 3) sub = atoi(argv[3]);
  if (argc > 4) users = atoi(argv[4]);
  load(argv[2], *p == '1' ? " temp " : *p == '4' ? " bg " : (proj == 0x3213 || proj == 0x3215 || proj == 0x3261) ? " bp bg " : " bp ");
  put16(0, 0x0437); put16(2, proj); put16(0xC2, atoi(p)); /* chip id, project number (hex, decimal) */
  time_t now = time(0); struct tm lt; localtime_r(&now, &lt); off = lt.tm_gmtoff;
  if ((fd = posix_openpt(O_RDWR | O_NOCTTY)) < 0 || grantpt(fd) || unlockpt(fd)) { perror("pty"); return 1; }
  char *sp = ptsname(fd); int s = open(sp, O_RDWR | O_NOCTTY); struct termios tio; /* kept open: no hang-up between opens */
  tcgetattr(s, &tio); cfmakeraw(&tio); tcsetattr(s, TCSANOW, &tio);
  printf("%s\n", sp); fflush(stdout);
  fprintf(stderr, "meter TD%04X on %s, %d readings\n", proj, sp, nrec);
  for (;;) {
    if (n < 7 && !fill(n ? 1000 : -1)) { n = 0; continue; } /* a partial frame goes stale after 1 s */
    if (buf[0] != 0x51) { drop(1); continue; }                 /* resynchronise on 0x51 */
    if (n < 7) continue;
    if (buf[6] != 0xA3) { drop(1); continue; }
    if (n == 7) fill(150); /* does a checksum byte follow A3? */
    int cs = n > 7; unsigned char f[7];
    memcpy(f, buf, 7);
    if (cs && buf[7] != sum(f)) {
      if (buf[7] != 0x51) { hex("bad checksum, dropped", buf, 8); drop(8); continue; }
      cs = 0;
    }
    drop(cs ? 8 : 7);
    answer(f, cs);
  }
}
