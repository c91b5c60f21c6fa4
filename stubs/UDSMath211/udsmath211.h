/*
 * UDSMath211: a replacement for the missing sewer math engine UDSMath211.dll.
 * The structures repeat, field for field, QUALEZA's VB namespace QUALEZA.UDSMathStructures
 * (src/QUALEZA/Model/UDSMathStructures.vb); the functions are the ten that
 * QUALEZA_model.vb declares. Units: elevations, lengths ft; sizes, depths in; areas in^2;
 * velocities fps; flows cfs; times min; intensities in/hr; basin area ac.
 */
#ifndef UDSMATH211_H
#define UDSMATH211_H

#include <stdint.h>

#define CBOOL_FALSE 0
#define CBOOL_TRUE 1
#define I_FORMULA 1
#define I_TABLE 2
#define SWR_CIRCULAR 1
#define SWR_BOX 2
#define SWR_ELLIPSE 3

typedef struct { double P1, A, B, C; } UDSIntensityFormula;
typedef struct { double I_005, I_010, I_020, I_030, I_040, I_060, I_120; } UDSIntensityTable;
typedef struct { double S_s, W_min, V_total; } UDSExcavationParam;

typedef struct {
    int32_t I_Type;
    int16_t retPd;
    UDSIntensityFormula I_Formula;
    UDSIntensityTable I_Table;
    double C_u, Lmax_r, Lmax_u;
    int32_t tc_override;
    double D_min, K_d, V_max, V_min, HGL_o;
    UDSExcavationParam exInfo;
} UDSGlobalParam;

typedef struct {
    double A, C, C_5, L_o, S_o, L_f, V_f;
    double To_basin, Tf_basin, Tc_basin, I_basin, Tc_manhole, I_manhole;
} UDSBasin;

typedef struct { double Z_e; } UDSManhole;
typedef struct { double H, W; } UDSSewerDims;
typedef struct { double Q_total, Q_local; } UDSSewerFlow;
typedef struct { double D, V, A, P, Fr; } UDSFlowCondition;

typedef struct {
    int32_t isInvert;
    int32_t crossSection;
    UDSSewerDims givenDims;
    UDSSewerFlow givenFlow;
    double Z_u, L_s, S_s, n, K_b, K_m;
    UDSSewerDims calcDims, usedDims;
    UDSSewerFlow calcFlow;
    UDSFlowCondition critCond, normCond, capacity, pressCond;
    double H_b, H_m, H_f, L_u, HGL_U, HGL_D, EGL_U, EGL_D;
} UDSSewer;

typedef struct {
    double Wt_U, Wt_D, He_U, He_D, Hc_U, Hc_D, t, bed, Wb, V_ex;
} SwrExcavationInfo;

typedef struct {
    int32_t ID;
    UDSBasin basin;
    UDSManhole manhole;
    UDSSewer sewer;
    SwrExcavationInfo exInfo;
} UDSElement;

int32_t uds_initialize(void);
int32_t uds_setSystemParam(UDSGlobalParam *newparam);
int32_t uds_getSystemParam(UDSGlobalParam *outparam);
int32_t uds_addManholeSewer(int32_t parentId, UDSElement *data);
int32_t uds_getManholeSewer(int32_t ID, UDSElement *data);
int32_t uds_calcLocalContrib(void);
int32_t uds_sizeSewers(void);
int32_t uds_calcBackwater(void);
int32_t uds_calcExcavaton(void);
int32_t uds_finialize(void);

#endif
