/*
 * Stand-in for NIST REFPROP's Refprop.dll, which can't be had here. It serves only the 11 entry
 * points that src/NistRefrigerants.vb declares, in REFPROP's units (K, kPa, mol/L, J/mol,
 * J/(mol K), uPa s, W/(m K), g/mol), every argument by reference.
 *
 * Model: Peng-Robinson with a Peneloux volume shift, from the constants in the fluid file
 * (fluids/NAME.FLD, mixtures/NAME.mix, a commented text format of this stand-in's own). A mixture is
 * one pseudo-pure fluid, so bubble and dew points are the same. Transport properties come from
 * simple per-fluid correlations anchored at 313.15 K.
 */
#include <ctype.h>
#include <math.h>
#include <stdio.h>
#include <string.h>

#define RGAS 8.314462618 /* J/(mol K) = kPa L/(mol K) */
#define SQ2 1.4142135623730951
#define T40 313.15

static struct {
    double wm, tc, pc, dc, acf, cp0, cp0slope;
    double etal, etalb, etav, tcxl, tcxv;
    double ac, b, kappa, shift, h0, s0;
} fl;

static void seterr(int *ierr, char *herr, int code, const char *msg, const char *arg)
{
    *ierr = code;
    snprintf(herr, 255, "[stand-in] %s %s", msg, arg ? arg : "");
}

/* Trims the blank padding and turns the Windows separators into '/'. */
static void unixpath(const char *in, char *out, size_t len)
{
    size_t n = 0;
    while (in[n] && n < len - 1) { out[n] = in[n] == '\\' ? '/' : in[n]; n++; }
    while (n > 0 && isspace((unsigned char)out[n - 1])) n--;
    out[n] = 0;
}

static int loadfluid(const char *name, int *ierr, char *herr)
{
    char path[4096], line[256], key[64];
    double value;
    FILE *f;
    unixpath(name, path, sizeof path);
    if (!(f = fopen(path, "r"))) { seterr(ierr, herr, 101, "Can't open fluid file", path); return 0; }
    memset(&fl, 0, sizeof fl);
    while (fgets(line, sizeof line, f)) {
        if (sscanf(line, "%63s %lf", key, &value) != 2 || key[0] == '#') continue;
        if (!strcmp(key, "molar_mass")) fl.wm = value;
        else if (!strcmp(key, "Tc")) fl.tc = value;
        else if (!strcmp(key, "Pc")) fl.pc = value;
        else if (!strcmp(key, "Dc")) fl.dc = value;
        else if (!strcmp(key, "acentric")) fl.acf = value;
        else if (!strcmp(key, "cp0_300")) fl.cp0 = value;
        else if (!strcmp(key, "cp0_slope")) fl.cp0slope = value;
        else if (!strcmp(key, "eta_liq")) fl.etal = value;
        else if (!strcmp(key, "eta_liq_B")) fl.etalb = value;
        else if (!strcmp(key, "eta_vap")) fl.etav = value;
        else if (!strcmp(key, "tcx_liq")) fl.tcxl = value / 1000;
        else if (!strcmp(key, "tcx_vap")) fl.tcxv = value / 1000;
    }
    fclose(f);
    if (fl.tc <= 0 || fl.pc <= 0 || fl.wm <= 0) { seterr(ierr, herr, 102, "Incomplete fluid file", path); return 0; }
    fl.ac = 0.45724 * RGAS * RGAS * fl.tc * fl.tc / fl.pc;
    fl.b = 0.07780 * RGAS * fl.tc / fl.pc;
    fl.kappa = 0.37464 + 1.54226 * fl.acf - 0.26992 * fl.acf * fl.acf;
    fl.shift = 0.40768 * RGAS * fl.tc / fl.pc * (0.29441 - (0.29056 - 0.08775 * fl.acf));
    *ierr = 0;
    return 1;
}

/* a(T) and its first two temperature derivatives. */
static void attr(double t, double *a, double *da, double *d2a)
{
    double g = 1 + fl.kappa * (1 - sqrt(t / fl.tc));
    double dg = -fl.kappa / (2 * sqrt(t * fl.tc));
    double d2g = fl.kappa / (4 * t * sqrt(t * fl.tc));
    *a = fl.ac * g * g;
    *da = fl.ac * 2 * g * dg;
    *d2a = fl.ac * 2 * (dg * dg + g * d2g);
}

/* Molar volume of the Peng-Robinson cubic (before the shift) at (t, p): smallest root for the
 * liquid, largest for the vapour. Returns the number of real roots. */
static int prvolume(double t, double p, int liquid, double *v)
{
    double a, da, d2a, A, B, c2, c1, c0, q, r, disc, z;
    int n, n3;
    attr(t, &a, &da, &d2a);
    A = a * p / (RGAS * RGAS * t * t);
    B = fl.b * p / (RGAS * t);
    c2 = -(1 - B); c1 = A - 3 * B * B - 2 * B; c0 = -(A * B - B * B - B * B * B);
    q = (3 * c1 - c2 * c2) / 9;
    r = (9 * c2 * c1 - 27 * c0 - 2 * c2 * c2 * c2) / 54;
    disc = q * q * q + r * r;
    n3 = disc <= 0;
    if (!n3) {
        z = cbrt(r + sqrt(disc)) + cbrt(r - sqrt(disc)) - c2 / 3;
    } else {
        double th = acos(r / sqrt(-q * q * q)), m = 2 * sqrt(-q);
        double z1 = m * cos(th / 3) - c2 / 3, z2 = m * cos((th + 2 * M_PI) / 3) - c2 / 3,
               z3 = m * cos((th + 4 * M_PI) / 3) - c2 / 3;
        double lo = fmin(z1, fmin(z2, z3)), hi = fmax(z1, fmax(z2, z3));
        if (lo <= B) lo = hi;
        z = liquid ? lo : hi;
    }
    for (n = 0; n < 3; n++) /* Newton steps polish the root that the closed form leaves rough */
        z -= (((z + c2) * z + c1) * z + c0) / ((3 * z + 2 * c2) * z + c1);
    *v = z * RGAS * t / p;
    return n3 ? 3 : 1;
}

static double pressure(double t, double v)
{
    double a, da, d2a;
    attr(t, &a, &da, &d2a);
    return RGAS * t / (v - fl.b) - a / (v * v + 2 * fl.b * v - fl.b * fl.b);
}

/* ln of the fugacity coefficient at (t, v) of the unshifted cubic. */
static double lnphi(double t, double v)
{
    double a, da, d2a, p = pressure(t, v), z = p * v / (RGAS * t);
    attr(t, &a, &da, &d2a);
    return z - 1 - log(z - fl.b * p / (RGAS * t))
        - a / (2 * SQ2 * fl.b * RGAS * t) * log((v + (1 + SQ2) * fl.b) / (v + (1 - SQ2) * fl.b));
}

/* Thermodynamic properties at (t, d), d the shifted molar density in mol/L. */
static void props(double t, double d, double *p, double *e, double *h, double *s, double *cv,
                  double *cp, double *w, double *hjt, double *dpdd, double *dpdt)
{
    double a, da, d2a, v = 1 / d + fl.shift, b = fl.b;
    double den = v * v + 2 * b * v - b * b;
    double l = log((v + (1 - SQ2) * b) / (v + (1 + SQ2) * b)) / (2 * SQ2 * b);
    double cp0 = fl.cp0 + fl.cp0slope * (t - 300);
    double dt = t - 300;
    double hig = fl.cp0 * dt + fl.cp0slope * dt * dt / 2;
    double sig = (fl.cp0 - 300 * fl.cp0slope) * log(t / 300) + fl.cp0slope * dt - RGAS * log(RGAS * t / (v * 101.325));
    double dpdv, dpdt_;
    attr(t, &a, &da, &d2a);
    *p = RGAS * t / (v - b) - a / den;
    dpdv = -RGAS * t / ((v - b) * (v - b)) + a * (2 * v + 2 * b) / (den * den);
    dpdt_ = RGAS / (v - b) - da / den;
    *e = hig - RGAS * t + (a - t * da) * l - fl.h0;
    *h = *e + *p / d;
    *s = sig + RGAS * log((v - b) / v) - da * l - fl.s0;
    *cv = cp0 - RGAS - t * d2a * l;
    *cp = *cv - t * dpdt_ * dpdt_ / dpdv;
    *w = dpdv < 0 ? sqrt(-(*cp / *cv) * dpdv * 1000 / (fl.wm * d * d)) : 0;
    *hjt = (t * (-dpdt_ / dpdv) - 1 / d) / *cp;
    *dpdd = -dpdv / (d * d);
    *dpdt = dpdt_;
}

/* Saturation pressure at t by equal fugacities (Newton in ln p). */
static int satpress(double t, double *p, double *vl, double *vv, int *ierr, char *herr)
{
    int it;
    double f = 1;
    if (t >= fl.tc || t <= 0) { seterr(ierr, herr, 121, "Temperature at or above the critical one", NULL); return 0; }
    *p = fl.pc * exp(5.373 * (1 + fl.acf) * (1 - fl.tc / t));
    for (it = 0; it < 200 && fabs(f) > 1e-11; it++) {
        double zl, zv;
        if (prvolume(t, *p, 1, vl) == 1) {
            *p *= *vl * *p / (RGAS * t) < 0.3074 ? 0.8 : 1.25;
            f = 1;
            continue;
        }
        prvolume(t, *p, 0, vv);
        f = lnphi(t, *vl) - lnphi(t, *vv);
        zl = *p * *vl / (RGAS * t);
        zv = *p * *vv / (RGAS * t);
        if (zv - zl < 1e-6) break;
        *p *= exp(-f / (zl - zv));
    }
    if (fabs(f) > 1e-8) { seterr(ierr, herr, 141, "No saturation solution", NULL); return 0; }
    *ierr = 0;
    return 1;
}

/* Saturation temperature at p, by secant steps on ln p against 1/t. */
static int sattemp(double p, double *t, int *ierr, char *herr)
{
    double vl, vv, p1, p2, t1, t2;
    int it;
    if (p >= fl.pc || p <= 0) { seterr(ierr, herr, 141, "Pressure at or above the critical one", NULL); return 0; }
    t1 = fl.tc / (1 - log(p / fl.pc) / (5.373 * (1 + fl.acf)));
    if (t1 >= fl.tc) t1 = 0.99 * fl.tc;
    t2 = 0.98 * t1;
    if (!satpress(t1, &p1, &vl, &vv, ierr, herr) || !satpress(t2, &p2, &vl, &vv, ierr, herr)) return 0;
    for (it = 0; it < 50 && fabs(p2 / p - 1) > 1e-10; it++) {
        double x = 1 / t2 + (log(p) - log(p2)) * (1 / t2 - 1 / t1) / (log(p2) - log(p1));
        t1 = t2; p1 = p2;
        t2 = fmin(1 / x, 0.9999 * fl.tc);
        if (!satpress(t2, &p2, &vl, &vv, ierr, herr)) return 0;
    }
    *t = t2;
    *ierr = 0;
    return 1;
}

static void setref(const char *hrf)
{
    double p, vl, vv, e, h, s, cv, cp, w, hjt, dpdd, dpdt;
    int ierr;
    char herr[256];
    fl.h0 = fl.s0 = 0;
    if (strncmp(hrf, "ASH", 3) || !satpress(233.15, &p, &vl, &vv, &ierr, herr)) return;
    props(233.15, 1 / (vl - fl.shift), &p, &e, &h, &s, &cv, &cp, &w, &hjt, &dpdd, &dpdt);
    fl.h0 = h;
    fl.s0 = s;
}

void SETUPdll(int *nc, char *hfld, char *hfmix, char *hrf, int *ierr, char *herr, int *l1, int *l2, int *l3, int *l4)
{
    char path[4096];
    FILE *f;
    unixpath(hfmix, path, sizeof path);
    if (!(f = fopen(path, "r"))) { seterr(ierr, herr, 101, "Can't open", path); return; }
    fclose(f);
    if (loadfluid(hfld, ierr, herr)) setref(hrf);
}

void SETMIXdll(char *hmxnme, char *hfmix, char *hrf, int *ncc, char *hfiles, double *x, int *ierr, char *herr,
               int *l1, int *l2, int *l3, int *l4, int *l5)
{
    *ncc = 1;
    x[0] = 1;
    SETUPdll(ncc, hmxnme, hfmix, hrf, ierr, herr, l1, l2, l3, l4);
}

void SETREFdll(char *hrf, int *ixflag, double *x0, double *h0, double *s0, double *t0, double *p0, int *ierr,
               char *herr, int *l1, int *l2)
{
    setref(hrf);
    *ierr = 0;
}

void CRITPdll(double *x, double *tc, double *pc, double *dc, int *ierr, char *herr, int *ln)
{
    *tc = fl.tc; *pc = fl.pc; *dc = fl.dc;
    *ierr = 0;
}

/* The molar mass of the composition x: the stand-in's one component, by its mole fraction. */
void WMOLdll(double *x, double *wm) { *wm = x[0] * fl.wm; }

void SATTdll(double *t, double *x, int *kph, double *p, double *dl, double *dv, double *xl, double *xv,
             int *ierr, char *herr, int *ln)
{
    double vl, vv;
    if (!satpress(*t, p, &vl, &vv, ierr, herr)) return;
    *dl = 1 / (vl - fl.shift);
    *dv = 1 / (vv - fl.shift);
    xl[0] = xv[0] = 1;
}

void SATPdll(double *p, double *x, int *kph, double *t, double *dl, double *dv, double *xl, double *xv,
             int *ierr, char *herr, int *ln)
{
    if (sattemp(*p, t, ierr, herr)) SATTdll(t, x, kph, p, dl, dv, xl, xv, ierr, herr, ln);
}

void THERMdll(double *t, double *d, double *x, double *p, double *e, double *h, double *s, double *cv,
              double *cp, double *w, double *hjt)
{
    double dpdd, dpdt;
    props(*t, *d, p, e, h, s, cv, cp, w, hjt, &dpdd, &dpdt);
}

void THERM2dll(double *t, double *d, double *x, double *p, double *e, double *h, double *s, double *cv,
               double *cp, double *w, double *z, double *hjt, double *aH, double *g, double *xkappa,
               double *beta, double *dpdd, double *d2pdd2, double *dpdt, double *dddt, double *dddp,
               double *spare1, double *spare2, double *spare3, double *spare4)
{
    props(*t, *d, p, e, h, s, cv, cp, w, hjt, dpdd, dpdt);
    *z = *p / (*d * RGAS * *t);
    *aH = *e - *t * *s;
    *g = *h - *t * *s;
    *dddp = 1 / *dpdd;
    *dddt = -*dpdt / *dpdd;
    *xkappa = *dddp / *d;
    *beta = -*dddt / *d;
    *d2pdd2 = *spare1 = *spare2 = *spare3 = *spare4 = 0;
}

void TPFLSHdll(double *t, double *p, double *x, double *d, double *dl, double *dv, double *xl, double *xv,
               double *q, double *e, double *h, double *s, double *cv, double *cp, double *w, int *ierr,
               char *herr, int *ln)
{
    double tsat = fl.tc, v, hjt, dpdd, dpdt, pout;
    int liquid;
    if (*p < fl.pc && !sattemp(*p, &tsat, ierr, herr)) return;
    liquid = *t < tsat;
    prvolume(*t, *p, liquid, &v);
    *d = *dl = *dv = 1 / (v - fl.shift);
    *q = liquid ? -998 : 998;
    xl[0] = xv[0] = 1;
    props(*t, *d, &pout, e, h, s, cv, cp, w, &hjt, &dpdd, &dpdt);
    *ierr = 0;
}

void TRNPRPdll(double *t, double *d, double *x, double *eta, double *tcx, int *ierr, char *herr, int *ln)
{
    double dt = *t - T40;
    if (*d > fl.dc) {
        *eta = fl.etal * exp(fl.etalb * (1 / *t - 1 / T40));
        *tcx = fl.tcxl * (1 - 0.005 * dt);
    } else {
        *eta = fl.etav * (1 + 0.003 * dt);
        *tcx = fl.tcxv * (1 + 0.006 * dt);
    }
    *ierr = 0;
}
