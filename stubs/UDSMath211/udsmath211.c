/*
 * UDSMath211: a small working replacement for the sewer math engine UDSMath211.dll, which
 * QUALEZA's model (Model/QUALEZA_model.vb) calls through ten Declare lines and which is not part
 * of this repository. Built by stubs/UDSMath211/UDSMath211.targets into libUDSMath211.so in
 * the program's folder, where Mono finds it for Lib "UDSMath211.dll".
 *
 * It keeps the system parameters and the manhole/sewer tree the model hands it and runs the
 * stages the report describes: rational method (Tc, I, Q), sewer sizing to commercial sizes by
 * Manning's equation, backwater from the outfall tailwater with friction, bend and lateral
 * losses, and the trench excavation estimate. Return codes are stage + routine + condition, as
 * QUALEZA_model.getErrorMessage decodes them.
 */
#include <math.h>
#include <stdlib.h>
#include <string.h>
#include "udsmath211.h"

#define G 32.2
#define KMAN 1.486
#define PI 3.14159265358979323846
#define NSEG 40
#define NSUB 20

/* stages, routines, conditions */
#define ST_RATIONAL 1000
#define ST_SIZER 2000
#define ST_BACKWATER 3000
#define ST_EXCAVATION 4000
#define RT_LOCAL 50
#define RT_BASIN_KNOWN 100
#define RT_PEAK 150
#define RT_MANHOLE_KNOWN 200
#define RT_SIZING 250
#define RT_FLOWCOND 300
#define RT_MH_BACKWATER 350
#define RT_PRESSURE 400
#define RT_SUBCRIT 450
#define RT_SUPERCRIT 500
#define C_NOINIT 1
#define C_BADPARENT 2
#define C_BADID 3
#define C_INVALID 4
#define C_SOLVER 5

typedef struct {
    UDSElement e;
    int parent;         /* index of the downstream element, -1 for the outfall */
    double sumCA;       /* C*A (or its equivalent from a known flow) of everything upstream */
    double accCA;       /* gathered from the children during the rational method */
    double accTc;       /* longest child Tc plus sewer travel time */
    double travel;      /* sewer travel time, min */
    double v_up, v_down;
} Node;

static int initialized = 0;
static UDSGlobalParam sys;
static Node *nodes = NULL;
static int nnodes = 0, capnodes = 0;

static const double circ_sizes[] = {8, 10, 12, 15, 18, 21, 24, 27, 30, 33, 36, 42, 48, 54, 60, 66,
                                    72, 78, 84, 90, 96, 102, 108, 114, 120, 132, 144};
static const double ell_sizes[][2] = {{14, 23}, {19, 30}, {22, 34}, {24, 38}, {27, 42}, {29, 45},
                                      {32, 49}, {34, 53}, {38, 60}, {43, 68}, {48, 76}, {53, 83},
                                      {58, 91}, {63, 98}, {68, 106}, {72, 113}, {77, 121},
                                      {82, 128}, {87, 136}, {92, 143}, {97, 151}, {106, 166},
                                      {116, 180}};
static const double box_rises[] = {24, 36, 48, 60, 72, 84, 96, 108, 120, 132, 144};

static int fin(double x) { return isfinite(x); }
static int given(double x) { return isfinite(x) && x > 0; }

static int find(int id)
{
    for (int i = 0; i < nnodes; i++)
        if (nodes[i].e.ID == id) return i;
    return -1;
}

/* ---- cross sections (ft) ---- */
typedef struct { int type; double H, W, n, S, Q; } Sec;

static void geom(const Sec *s, double y, double *A, double *P, double *T)
{
    double H = s->H, W = s->W;
    if (y <= 0) { *A = 0; *P = 0; *T = (s->type == SWR_BOX) ? W : 0; return; }
    if (s->type == SWR_BOX) {
        if (y >= H) { *A = W * H; *P = 2 * (W + H); *T = 0; return; }
        *A = W * y; *P = W + 2 * y; *T = W; return;
    }
    if (y > H) y = H;
    double th = acos(1 - 2 * y / H), phi = 2 * th;
    *A = (W / H) * H * H / 8 * (phi - sin(phi));
    *T = (y >= H) ? 0 : W * sin(th);
    if (W == H) { *P = H / 2 * phi; return; }
    /* ellipse arc from the invert, Simpson's rule */
    int m = 32;
    double h = th / m, sum = 0;
    for (int k = 0; k <= m; k++) {
        double t = k * h, f = sqrt(pow(W / 2 * cos(t), 2) + pow(H / 2 * sin(t), 2));
        sum += f * ((k == 0 || k == m) ? 1 : (k % 2 ? 4 : 2));
    }
    *P = 2 * sum * h / 3;
}

static void full(const Sec *s, double *A, double *P)
{
    double T;
    geom(s, s->H, A, P, &T);
}

static double manningQ(const Sec *s, double A, double P)
{
    if (A <= 0 || P <= 0 || s->S <= 0) return 0;
    return KMAN / s->n * A * pow(A / P, 2.0 / 3.0) * sqrt(s->S);
}

static double fricSlope(const Sec *s, double A, double P)
{
    if (A <= 0 || P <= 0) return INFINITY;
    double k = KMAN / s->n * A * pow(A / P, 2.0 / 3.0);
    return (s->Q / k) * (s->Q / k);
}

static double froude(const Sec *s, double A, double T)
{
    if (A <= 0) return INFINITY;
    if (T <= 0) return 0;
    return s->Q / A / sqrt(G * A / T);
}

/* Normal depth: the lowest depth carrying Q in gravity flow. 0 when none exists. */
static int normalDepth(const Sec *s, double *yn)
{
    double A, P, T, ypk = 0, qpk = 0;
    if (s->S <= 0) return 0;
    if (s->Q <= 0) { *yn = 0; return 1; }
    for (int i = 1; i <= 200; i++) {
        double y = s->H * (i < 200 ? i / 200.0 : 1 - 1e-9);
        geom(s, y, &A, &P, &T);
        double q = manningQ(s, A, P);
        if (q > qpk) { qpk = q; ypk = y; }
    }
    if (s->Q > qpk) return 0;
    double lo = 0, hi = ypk;
    for (int i = 0; i < 80; i++) {
        double mid = (lo + hi) / 2;
        geom(s, mid, &A, &P, &T);
        if (manningQ(s, A, P) < s->Q) lo = mid; else hi = mid;
    }
    *yn = hi;
    return 1;
}

/* Critical depth: Q^2 T / (g A^3) = 1. 0 when the section fills first. */
static int criticalDepth(const Sec *s, double *yc)
{
    double A, P, T, lo = s->H * 1e-7, hi = s->H * (1 - 1e-7);
    if (s->Q <= 0) { *yc = 0; return 1; }
    geom(s, hi, &A, &P, &T);
    if (s->Q * s->Q * T / (G * A * A * A) > 1) return 0;
    for (int i = 0; i < 80; i++) {
        double mid = (lo + hi) / 2;
        geom(s, mid, &A, &P, &T);
        if (s->Q * s->Q * T / (G * A * A * A) > 1) lo = mid; else hi = mid;
    }
    *yc = hi;
    return 1;
}

/* Specific force Q^2/(gA) + A*zbar; full sections add the pressure head above the crown. */
static double specForce(const Sec *s, double y, int isFull, double head)
{
    double A, P, T, Ay = 0;
    if (isFull) {
        full(s, &A, &P);
        return s->Q * s->Q / (G * A) + A * (head - s->H / 2);
    }
    int m = 30;
    for (int k = 1; k <= m; k++) {
        double a, p, t;
        geom(s, y * (k - 0.5) / m, &a, &p, &t);
        Ay += a * y / m;
    }
    geom(s, y, &A, &P, &T);
    return s->Q * s->Q / (G * A) + Ay;
}

static void setCond(UDSFlowCondition *c, const Sec *s, double y, double A, double P, double Fr)
{
    c->D = y * 12;
    c->A = A * 144;
    c->P = P * 12;
    c->V = A > 0 ? s->Q / A : 0;
    c->Fr = Fr;
}

static Sec usedSec(const UDSSewer *w)
{
    Sec s;
    s.type = w->crossSection;
    s.H = w->usedDims.H / 12;
    s.W = (w->crossSection == SWR_CIRCULAR) ? s.H : w->usedDims.W / 12;
    s.n = w->n;
    s.S = w->S_s;
    s.Q = w->calcFlow.Q_total;
    return s;
}

/* Normal, critical, full-flow and pressurized conditions for the used size. */
static void conditions(UDSSewer *w)
{
    Sec s = usedSec(w);
    double Af, Pf, A, P, T, y;
    full(&s, &Af, &Pf);
    memset(&w->capacity, 0, sizeof w->capacity);
    w->capacity.D = s.H * 12;
    w->capacity.A = Af * 144;
    w->capacity.P = Pf * 12;
    w->capacity.V = s.S > 0 ? KMAN / s.n * pow(Af / Pf, 2.0 / 3.0) * sqrt(s.S) : 0;
    setCond(&w->pressCond, &s, s.H, Af, Pf, 0);
    memset(&w->normCond, 0, sizeof w->normCond);
    memset(&w->critCond, 0, sizeof w->critCond);
    if (s.Q <= 0) return;
    if (normalDepth(&s, &y)) {
        geom(&s, y, &A, &P, &T);
        setCond(&w->normCond, &s, y, A, P, froude(&s, A, T));
    } else {
        w->normCond = w->pressCond; /* no gravity flow carries Q: pressurized */
    }
    if (criticalDepth(&s, &y)) {
        geom(&s, y, &A, &P, &T);
        setCond(&w->critCond, &s, y, A, P, 1);
    } else {
        w->critCond = w->pressCond;
    }
}

/* Smallest commercial size >= D_min whose normal depth is at most K_d x rise. */
static int sizeSewer(UDSSewer *w)
{
    int type = w->crossSection;
    if (type != SWR_CIRCULAR && type != SWR_BOX && type != SWR_ELLIPSE) return C_INVALID;
    if (!fin(sys.D_min) || sys.D_min < 0 || !given(sys.K_d)) return C_INVALID;
    if (!given(w->n) || !fin(w->S_s)) return C_INVALID;
    double gH = given(w->givenDims.H) ? w->givenDims.H : 0;
    double gW = type == SWR_CIRCULAR ? gH : (given(w->givenDims.W) ? w->givenDims.W : 0);
    int haveGiven = gH > 0 && gW > 0;
    w->calcDims.H = w->calcDims.W = 0;
    if (w->S_s > 0) {
        int count = type == SWR_CIRCULAR ? (int)(sizeof circ_sizes / sizeof circ_sizes[0])
                  : type == SWR_ELLIPSE ? (int)(sizeof ell_sizes / sizeof ell_sizes[0])
                  : (int)(sizeof box_rises / sizeof box_rises[0]);
        double lastH = 0, lastW = 0;
        for (int i = 0; i < count; i++) {
            double H, W;
            if (type == SWR_CIRCULAR) H = W = circ_sizes[i];
            else if (type == SWR_ELLIPSE) { H = ell_sizes[i][0]; W = ell_sizes[i][1]; }
            else { H = box_rises[i]; W = gW > 0 ? gW : H; }
            if (H < sys.D_min || (W < sys.D_min && !(type == SWR_BOX && gW > 0))) continue;
            lastH = H; lastW = W;
            Sec s = {type, H / 12, W / 12, w->n, w->S_s, w->calcFlow.Q_total};
            double yn;
            if (normalDepth(&s, &yn) && yn <= sys.K_d * s.H) break;
        }
        /* None large enough: the largest is suggested and the report flags its depth. */
        w->calcDims.H = lastH;
        w->calcDims.W = lastW;
        if (lastH <= 0) return C_SOLVER;
    } else if (!haveGiven) {
        return C_INVALID; /* a flat or adverse sewer can only be checked at a given size */
    }
    if (haveGiven) { w->usedDims.H = gH; w->usedDims.W = gW; }
    else w->usedDims = w->calcDims;
    conditions(w);
    return 0;
}

/* ---- rainfall ---- */
static const double tab_t[7] = {5, 10, 20, 30, 40, 60, 120};

static void tabValues(double *v)
{
    const UDSIntensityTable *t = &sys.I_Table;
    v[0] = t->I_005; v[1] = t->I_010; v[2] = t->I_020; v[3] = t->I_030;
    v[4] = t->I_040; v[5] = t->I_060; v[6] = t->I_120;
}

static double intensity(double tc)
{
    if (sys.I_Type == I_FORMULA)
        return sys.I_Formula.A * sys.I_Formula.P1 / pow(sys.I_Formula.B + tc, sys.I_Formula.C);
    double v[7];
    tabValues(v);
    if (tc <= tab_t[0]) return v[0];
    for (int i = 1; i < 7; i++)
        if (tc <= tab_t[i])
            return v[i - 1] + (v[i] - v[i - 1]) * (tc - tab_t[i - 1]) / (tab_t[i] - tab_t[i - 1]);
    return v[6];
}

/* Tc whose intensity is I (from a known flow). */
static double durationOf(double I)
{
    if (sys.I_Type == I_FORMULA) {
        double tc = pow(sys.I_Formula.A * sys.I_Formula.P1 / I, 1 / sys.I_Formula.C) - sys.I_Formula.B;
        return tc < 0 ? 0 : tc;
    }
    double v[7];
    tabValues(v);
    if (I >= v[0]) return tab_t[0];
    for (int i = 1; i < 7; i++)
        if (I >= v[i] && v[i - 1] != v[i])
            return tab_t[i - 1] + (tab_t[i] - tab_t[i - 1]) * (v[i - 1] - I) / (v[i - 1] - v[i]);
    return tab_t[6];
}

static int rainfallValid(void)
{
    if (sys.I_Type == I_FORMULA) {
        const UDSIntensityFormula *f = &sys.I_Formula;
        return given(f->P1) && given(f->A) && fin(f->B) && f->B >= 0 && given(f->C);
    }
    if (sys.I_Type == I_TABLE) {
        double v[7];
        tabValues(v);
        for (int i = 0; i < 7; i++)
            if (!given(v[i])) return 0;
        return 1;
    }
    return 0;
}

/* ---- API ---- */
int32_t uds_initialize(void)
{
    free(nodes);
    nodes = NULL;
    nnodes = capnodes = 0;
    memset(&sys, 0, sizeof sys);
    initialized = 1;
    return 0;
}

int32_t uds_finialize(void)
{
    if (!initialized) return C_NOINIT;
    free(nodes);
    nodes = NULL;
    nnodes = capnodes = 0;
    initialized = 0;
    return 0;
}

int32_t uds_setSystemParam(UDSGlobalParam *newparam)
{
    if (!initialized) return C_NOINIT;
    sys = *newparam;
    sys.exInfo.V_total = 0;
    return 0;
}

int32_t uds_getSystemParam(UDSGlobalParam *outparam)
{
    if (!initialized) return C_NOINIT;
    *outparam = sys;
    return 0;
}

int32_t uds_addManholeSewer(int32_t parentId, UDSElement *data)
{
    if (!initialized) return C_NOINIT;
    if (data->ID < 0 || find(data->ID) >= 0) return C_BADID;
    int parent = -1;
    if (data->ID != 0 || nnodes > 0) {
        parent = find(parentId);
        if (parent < 0) return C_BADPARENT;
    }
    if (nnodes == capnodes) {
        int cap = capnodes ? capnodes * 2 : 16;
        Node *grown = realloc(nodes, cap * sizeof(Node));
        if (!grown) return -1;
        nodes = grown;
        capnodes = cap;
    }
    memset(&nodes[nnodes], 0, sizeof(Node));
    nodes[nnodes].e = *data;
    nodes[nnodes].parent = parent;
    nnodes++;
    return 0;
}

int32_t uds_getManholeSewer(int32_t ID, UDSElement *data)
{
    if (!initialized) return C_NOINIT;
    int i = find(ID);
    if (i < 0) return C_BADID;
    *data = nodes[i].e;
    /* A crown-based elevation goes back as the invert of the used size. */
    if (data->sewer.isInvert == CBOOL_FALSE) data->sewer.Z_u -= data->sewer.usedDims.H / 12;
    return 0;
}

/* Rational method, upstream to downstream (children were added after their parents). */
int32_t uds_calcLocalContrib(void)
{
    if (!initialized) return ST_RATIONAL + RT_LOCAL + C_NOINIT;
    if (!rainfallValid() || !fin(sys.C_u) || !fin(sys.Lmax_r) || !fin(sys.Lmax_u))
        return ST_RATIONAL + RT_LOCAL + C_INVALID;
    for (int i = 0; i < nnodes; i++) nodes[i].accCA = nodes[i].accTc = 0;
    for (int i = nnodes - 1; i >= 0; i--) {
        Node *nd = &nodes[i];
        UDSBasin *b = &nd->e.basin;
        UDSSewer *w = &nd->e.sewer;
        double CA = 0, Qloc = 0;
        b->To_basin = b->Tf_basin = b->Tc_basin = b->I_basin = 0;
        if (!fin(b->A) || b->A < 0) return ST_RATIONAL + RT_LOCAL + C_INVALID;
        if (b->A > 0) {
            if (!fin(b->C) || b->C < 0 || !fin(b->C_5) || !fin(b->L_o) || b->L_o < 0 ||
                !fin(b->L_f) || b->L_f < 0 || (b->L_o > 0 && !given(b->S_o)) ||
                (b->L_f > 0 && !given(b->V_f)))
                return ST_RATIONAL + RT_LOCAL + C_INVALID;
            int rural = b->C_5 < sys.C_u;
            double Lo = fmin(b->L_o, rural ? sys.Lmax_r : sys.Lmax_u);
            b->To_basin = Lo > 0 ? 0.395 * (1.1 - b->C_5) * sqrt(Lo) / cbrt(b->S_o) : 0;
            b->Tf_basin = b->L_f > 0 ? b->L_f / b->V_f / 60 : 0;
            double tc = b->To_basin + b->Tf_basin;
            if (sys.tc_override == CBOOL_TRUE) tc = fmin(tc, 10 + (b->L_o + b->L_f) / 180);
            b->Tc_basin = fmax(tc, rural ? 10 : 5);
            b->I_basin = intensity(b->Tc_basin);
            CA = b->C * b->A;
            Qloc = CA * b->I_basin;
        }
        if (given(w->givenFlow.Q_local)) {
            Qloc = w->givenFlow.Q_local;
            if (CA > 0) {
                b->I_basin = Qloc / CA;
                b->Tc_basin = durationOf(b->I_basin);
                if (!fin(b->Tc_basin)) return ST_RATIONAL + RT_BASIN_KNOWN + C_SOLVER;
                CA = Qloc / intensity(b->Tc_basin); /* differs from C*A only past the curve's ends */
            } else {
                b->Tc_basin = 5;
                b->I_basin = intensity(b->Tc_basin);
                CA = Qloc / b->I_basin;
            }
        }
        if (!fin(Qloc) || !fin(b->Tc_basin)) return ST_RATIONAL + RT_LOCAL + C_SOLVER;
        w->calcFlow.Q_local = Qloc;

        /* manhole: longest Tc reaching it, flow from all C*A upstream */
        double sumCA = CA + nd->accCA;
        double tcm = CA > 0 ? fmax(b->Tc_basin, nd->accTc) : nd->accTc;
        double Im = sumCA > 0 ? intensity(tcm) : 0;
        double Qt = Im * sumCA;
        if (given(w->givenFlow.Q_total)) {
            Qt = w->givenFlow.Q_total;
            if (sumCA > 0) {
                Im = Qt / sumCA;
                tcm = durationOf(Im);
                if (!fin(tcm)) return ST_RATIONAL + RT_MANHOLE_KNOWN + C_SOLVER;
                sumCA = Qt / intensity(tcm);
            } else {
                if (tcm <= 0) tcm = 5;
                Im = intensity(tcm);
                sumCA = Qt / Im;
            }
        }
        if (!fin(Qt) || !fin(tcm)) return ST_RATIONAL + RT_PEAK + C_SOLVER;
        b->Tc_manhole = tcm;
        b->I_manhole = Im;
        w->calcFlow.Q_total = Qt;
        nd->sumCA = sumCA;
        if (nd->parent < 0) continue;

        /* travel time down this sewer at its sized velocity */
        int r = sizeSewer(w);
        if (r) return ST_RATIONAL + RT_PEAK + r;
        if (!given(w->L_s)) return ST_RATIONAL + RT_PEAK + C_INVALID;
        double V = w->normCond.V > 0 ? w->normCond.V : w->capacity.V;
        nd->travel = V > 0 ? w->L_s / V / 60 : 0;
        Node *p = &nodes[nd->parent];
        p->accCA += sumCA;
        p->accTc = fmax(p->accTc, tcm + nd->travel);
    }
    return 0;
}

int32_t uds_sizeSewers(void)
{
    if (!initialized) return ST_SIZER + RT_SIZING + C_NOINIT;
    for (int i = 0; i < nnodes; i++) {
        if (nodes[i].parent < 0) continue;
        int r = sizeSewer(&nodes[i].e.sewer);
        if (r) return ST_SIZER + RT_SIZING + r;
    }
    return 0;
}

/* Open-channel depth change over dx by the gradually varied flow equation; dir = +1 going
   upstream on a subcritical profile, -1 going downstream on a supercritical one. */
static double gvfStep(const Sec *s, double y, double dx, int dir, double ymin, double ymax)
{
    double h = dx / NSUB;
    for (int k = 0; k < NSUB; k++) {
        double A, P, T;
        geom(s, y, &A, &P, &T);
        double den = 1 - pow(froude(s, A, T), 2);
        if (fabs(den) < 1e-3) den = den < 0 ? -1e-3 : 1e-3;
        double dy = h * (dir > 0 ? (fricSlope(s, A, P) - s->S) : (s->S - fricSlope(s, A, P))) / den;
        if (fabs(dy) > s->H / 20) dy = dy > 0 ? s->H / 20 : -s->H / 20;
        y += dy;
        if (y < ymin) y = ymin;
        if (y > ymax) y = ymax;
    }
    return y;
}

/* Water surface along one sewer for a tailwater HGL at its downstream end. */
static int solveSewer(Node *nd, double tw)
{
    UDSSewer *w = &nd->e.sewer;
    Sec s = usedSec(w);
    double L = w->L_s, invU = w->Z_u - (w->isInvert == CBOOL_FALSE ? s.H : 0);
    double invD = invU - L * s.S, dx = L / NSEG, Af, Pf, A, P, T;
    full(&s, &Af, &Pf);
    w->L_u = 0;
    if (s.Q <= 0) {
        w->HGL_D = w->EGL_D = fmax(tw, invD);
        w->HGL_U = w->EGL_U = fmax(tw, invU);
        nd->v_up = nd->v_down = 0;
        return 0;
    }
    double yc, yn, Sff = fricSlope(&s, Af, Pf);
    if (!fin(Sff)) return RT_PRESSURE + C_SOLVER;
    int hasYc = criticalDepth(&s, &yc), hasYn = normalDepth(&s, &yn);

    /* subcritical profile, marched upstream from the tailwater */
    double ysub[NSEG + 1], hsub[NSEG + 1];
    int fsub[NSEG + 1];
    double y = tw - invD, hgl = tw;
    int isFull = 0;
    if (!hasYc) yc = s.H;
    if (y >= s.H) isFull = 1;
    else if (y < yc) {
        y = yc;
        if (y >= s.H) { isFull = 1; hgl = invD + s.H; }
    }
    for (int i = 0; i <= NSEG; i++) {
        double inv = invD + s.S * dx * i;
        if (i > 0) {
            if (isFull) {
                hgl += Sff * dx;
                y = hgl - inv;
                if (y < s.H) { isFull = 0; y = s.H * (1 - 1e-6); }
            } else {
                y = gvfStep(&s, y, dx, 1, yc, s.H);
                if (y >= s.H) { isFull = 1; hgl = inv + s.H; }
            }
        }
        ysub[i] = isFull ? s.H : y;
        hsub[i] = isFull ? hgl : inv + y;
        fsub[i] = isFull;
    }

    /* supercritical profile from critical depth at the upstream end, where the sewer is steep */
    double ysup[NSEG + 1];
    int steep = hasYc && hasYn && yn < yc && s.S > 0;
    if (steep) {
        y = yc * (1 - 1e-3);
        for (int i = NSEG; i >= 0; i--) {
            if (i < NSEG) y = gvfStep(&s, y, dx, -1, yn, yc);
            ysup[i] = y;
        }
    }

    /* the regime with the larger specific force governs; a jump joins them */
    int sup = steep, regime = RT_SUBCRIT;
    double yU = 0, yD = 0, hU = 0, hD = 0;
    int fU = 0, fD = 0, fPrev = 0;
    for (int i = NSEG; i >= 0; i--) {
        double inv = invD + s.S * dx * i;
        if (sup && specForce(&s, ysup[i], 0, 0) < specForce(&s, ysub[i], fsub[i], hsub[i] - inv))
            sup = 0;
        int f = sup ? 0 : fsub[i];
        double yy = sup ? ysup[i] : ysub[i], hh = sup ? inv + ysup[i] : hsub[i];
        if (i == NSEG) { yU = yy; hU = hh; fU = f; if (sup) regime = RT_SUPERCRIT; }
        if (i == 0) { yD = yy; hD = hh; fD = f; }
        if (i < NSEG && f && fPrev) w->L_u += dx; /* surcharged length */
        fPrev = f;
    }
    geom(&s, yU, &A, &P, &T);
    nd->v_up = fU ? s.Q / Af : s.Q / A;
    geom(&s, yD, &A, &P, &T);
    nd->v_down = fD ? s.Q / Af : s.Q / A;
    w->HGL_U = hU;
    w->HGL_D = hD;
    w->EGL_U = hU + nd->v_up * nd->v_up / (2 * G);
    w->EGL_D = hD + nd->v_down * nd->v_down / (2 * G);
    w->H_f = w->EGL_U - w->EGL_D;
    if (w->L_u >= L * (1 - 1e-9)) { w->L_u = L; w->normCond.Fr = 0; }
    if (!fin(w->EGL_U) || !fin(w->EGL_D)) return regime + C_SOLVER;
    return 0;
}

/* Backwater from the outfall tailwater up through the tree. */
int32_t uds_calcBackwater(void)
{
    if (!initialized) return ST_BACKWATER + RT_MH_BACKWATER + C_NOINIT;
    if (!fin(sys.HGL_o)) return ST_BACKWATER + RT_MH_BACKWATER + C_INVALID;
    for (int i = 0; i < nnodes; i++) {
        Node *nd = &nodes[i];
        UDSSewer *w = &nd->e.sewer;
        w->H_b = w->H_m = 0;
        if (nd->parent < 0) {
            w->HGL_U = w->HGL_D = w->EGL_U = w->EGL_D = sys.HGL_o;
            w->H_f = w->L_u = 0;
            nd->v_up = nd->v_down = 0;
            continue;
        }
        if (!fin(w->Z_u) || !given(w->L_s) || !fin(w->S_s) || !given(w->usedDims.H) || !given(w->n))
            return ST_BACKWATER + RT_FLOWCOND + C_INVALID;
        Node *p = &nodes[nd->parent];
        int r;
        if (p->parent < 0) {
            r = solveSewer(nd, sys.HGL_o); /* no manhole losses at the outfall */
        } else {
            double Kb = fin(w->K_b) ? w->K_b : 0, Km = fin(w->K_m) ? w->K_m : 0;
            double vfo2 = p->v_up * p->v_up / (2 * G);
            double vfi = w->normCond.V;
            r = 0;
            for (int k = 0; k < 4 && !r; k++) {
                double vfi2 = vfi * vfi / (2 * G);
                w->H_b = Kb * vfi2;
                w->H_m = vfo2 - Km * vfi2;
                r = solveSewer(nd, p->e.sewer.EGL_U + w->H_b + w->H_m - vfi2);
                vfi = nd->v_down;
            }
        }
        if (r) return ST_BACKWATER + r;
    }
    return 0;
}

/* Trench excavation per sewer and in total. */
int32_t uds_calcExcavaton(void)
{
    if (!initialized) return ST_EXCAVATION + C_NOINIT;
    if (!fin(sys.exInfo.S_s) || sys.exInfo.S_s < 0 || !fin(sys.exInfo.W_min))
        return ST_EXCAVATION + C_INVALID;
    double total = 0;
    for (int i = 0; i < nnodes; i++) {
        Node *nd = &nodes[i];
        if (nd->parent < 0) continue;
        UDSSewer *w = &nd->e.sewer;
        SwrExcavationInfo *x = &nd->e.exInfo;
        double ZeU = nd->e.manhole.Z_e, ZeD = nodes[nd->parent].e.manhole.Z_e;
        if (!fin(ZeU) || !fin(ZeD) || !fin(w->Z_u) || !fin(w->L_s) || !fin(w->S_s))
            return ST_EXCAVATION + C_INVALID;
        Sec s = usedSec(w);
        double Af, Pf;
        full(&s, &Af, &Pf);
        double D = sqrt(4 * Af / PI) * 12;   /* equivalent diameter, in */
        double t = D / 12 + 1, bed = D < 33 ? 4 : (D < 60 ? 6 : 8);
        double Wb = fmax((s.W * 12 + 2 * t + 36) / 12, sys.exInfo.W_min);
        double invU = w->Z_u - (w->isInvert == CBOOL_FALSE ? s.H : 0), invD = invU - w->L_s * w->S_s;
        x->t = t / 12;
        x->bed = bed / 12;
        x->Wb = Wb;
        x->He_U = fmax(ZeU - (invU - (t + bed) / 12), 0);
        x->He_D = fmax(ZeD - (invD - (t + bed) / 12), 0);
        x->Hc_U = ZeU - (invU + s.H + t / 12);
        x->Hc_D = ZeD - (invD + s.H + t / 12);
        x->Wt_U = Wb + 2 * sys.exInfo.S_s * x->He_U;
        x->Wt_D = Wb + 2 * sys.exInfo.S_s * x->He_D;
        x->V_ex = w->L_s * ((Wb + x->Wt_U) / 2 * x->He_U + (Wb + x->Wt_D) / 2 * x->He_D) / 2;
        total += x->V_ex;
    }
    sys.exInfo.V_total = total;
    return 0;
}
