/*
 * Stand-in for PreLineN.dll, the payroll application's link library. It does real look-ups in
 * plain-text data files in the current folder (Nomina sets it to the installation folder before
 * each call), one record a line: its key, then the record's characters at the widths of
 * Nomina.vb's structures, a short line padded with blanks. Each file is sorted by its key.
 *   EMPRESAS.TXT  company (5), DatosEmpresa (136)
 *   CENTROS.TXT   company (5), centre (5), DatosCentro (384)
 *   TRABAJAD.TXT  company (5), worker (6), DatosTrabajadorX (675), of which DatosTrabajador is
 *                 the first 674
 *   VIDALAB.TXT   company (5), worker (6), one history entry of 63 characters: its date
 *                 (yyyyMMdd) and its text; the entries go one after another into TVidaLaboral
 *   PUESTOS.TXT   company (5), DatosPuestoTrabajo (38), keyed by its Codigo
 *   CATEGOR.TXT   DatosCategoriaProfesional (39), keyed by CodConvenio and CodCategoria
 *   IMPARBOL.TXT  table (2), DatosImputacionArbol (100), keyed by Reg2ImputClave
 *   IMPNODOS.TXT  table (2), DatosImputacionNodo (40), keyed by Level1 to Level4
 *   INCIDENC.TXT  written by NTRATAINCIDENCIA: company (5), DatosIncidencia (48)
 * Action "L" reads the record with the given code, "S" the next one after it (a blank code gives
 * the first). Two-character results: "OK" found, "NE" not found, "FL" end of the list, "9D" a
 * worker with a leave date. 50-character results: "OK" or a short text.
 */
#include <stdio.h>
#include <string.h>
#include <sys/stat.h>

#define LINEA 1024
#define VIDA 63

/* Reads the next line of f into l, padded with blanks to LINEA - 1 characters. */
static int leer(FILE *f, char *l) {
    if (!fgets(l, LINEA, f)) return 0;
    size_t n = strcspn(l, "\r\n");
    memset(l + n, ' ', LINEA - 1 - n);
    l[LINEA - 1] = 0;
    return 1;
}

/* Copies n characters of s into d, a NUL byte becoming a blank. */
static void copiar(char *d, const char *s, size_t n) {
    for (size_t i = 0; i < n; i++) d[i] = s[i] ? s[i] : ' ';
}

static void retorno50(char *r, const char *texto) {
    memset(r, ' ', 50);
    memcpy(r, texto, strlen(texto));
}

/*
 * Finds in fichero the line of the group grupo (its first lg characters) whose code (the lc
 * characters after the group) is codigo for "L", or the first one after codigo for "S". With
 * pf > 0 only lines holding filtro (5 characters) at position pf count.
 */
static const char *buscar(const char *fichero, const char *grupo, size_t lg, const char *codigo,
                          size_t lc, char accion, size_t pf, const char *filtro, char *l) {
    char clave[16];
    const char *r = accion == 'S' ? "FL" : "NE";
    FILE *f = fopen(fichero, "r");
    copiar(clave, codigo, lc);
    if (!f) return "NE";
    while (leer(f, l)) {
        if (memcmp(l, grupo, lg) || (pf && memcmp(l + pf, filtro, 5))) continue;
        int c = memcmp(l + lg, clave, lc);
        if (accion == 'S' ? c > 0 : c == 0) {
            r = "OK";
            break;
        }
    }
    fclose(f);
    return r;
}

/* buscar, then the found code goes back into codigo and the record, from position od, into datos. */
static const char *tratar(const char *fichero, const char *grupo, size_t lg, char *codigo, size_t lc,
                          char accion, size_t pf, const char *filtro, char *datos, size_t ld, size_t od) {
    char l[LINEA];
    const char *r = buscar(fichero, grupo, lg, codigo, lc, accion, pf, filtro, l);
    if (r[0] == 'O') {
        memcpy(codigo, l + lg, lc);
        memcpy(datos, l + od, ld);
    }
    return r;
}

void NINICIALIZAPRELINE(char *aplicacion, char *version, char *path, char *retorno) {
    struct stat st;
    int ok = !strcmp(aplicacion, "3GT") && !strcmp(version, "02") && !stat(path, &st) && S_ISDIR(st.st_mode);
    retorno50(retorno, ok ? "OK" : "Aplicacion, version o camino no validos");
}

void NFINALIZA(void) {}

void PNTRATAEMPRESA(char *accion, char *bloquear, char *empresa, char *datos, char *retorno) {
    memcpy(retorno, tratar("EMPRESAS.TXT", "", 0, empresa, 5, accion[0], 0, 0, datos, 136, 5), 2);
}

void PNTRATACENTRO(char *accion, char *bloquear, char *empresa, char *centro, char *datos, char *retorno) {
    memcpy(retorno, tratar("CENTROS.TXT", empresa, 5, centro, 5, accion[0], 0, 0, datos, 384, 10), 2);
}

/* Workers of the company, of the centre unless it is "00000"; the Centro field is at 54. */
static void trabajador(char *accion, char *empresa, char *centro, char *codigo, char *datos, size_t ld, char *retorno) {
    size_t pf = memcmp(centro, "00000", 5) ? 11 + 54 : 0;
    const char *r = tratar("TRABAJAD.TXT", empresa, 5, codigo, 6, accion[0], pf, centro, datos, ld, 11);
    if (r[0] == 'O' && memcmp(datos + 208, "        ", 8)) r = "9D"; /* FechaBaja */
    memcpy(retorno, r, 2);
}

void PNTRATATRABAJADOR(char *accion, char *bloquear, char *empresa, char *centro, char *codigo, char *datos, char *retorno) {
    trabajador(accion, empresa, centro, codigo, datos, 674, retorno);
}

void PNTRATATRABAJADOX(char *accion, char *bloquear, char *empresa, char *centro, char *codigo, char *datos, char *retorno) {
    trabajador(accion, empresa, centro, codigo, datos, 675, retorno);
}

void PNVIDALABORAL(char *empresa, char *codigo, char *fechaInicio, char *fechaFin, char *datos, char *retorno) {
    char l[LINEA];
    int n = 0;
    FILE *f;
    memcpy(retorno, buscar("TRABAJAD.TXT", empresa, 5, codigo, 6, 'L', 0, 0, l), 2);
    if (retorno[0] != 'O') return;
    memset(datos, ' ', 630);
    if (!(f = fopen("VIDALAB.TXT", "r"))) return;
    while (n < 630 / VIDA && leer(f, l))
        if (!memcmp(l, empresa, 5) && !memcmp(l + 5, codigo, 6) &&
            memcmp(l + 11, fechaInicio, 8) >= 0 && memcmp(l + 11, fechaFin, 8) <= 0)
            memcpy(datos + VIDA * n++, l + 11, VIDA);
    fclose(f);
}

void NOBTENERPUESTOTRABAJO(char *empresa, char *accion, char *datos, char *retorno) {
    memcpy(retorno, tratar("PUESTOS.TXT", empresa, 5, datos, 8, accion[0], 0, 0, datos, 38, 5), 2);
}

void NOBTENERCATEGORIAPROFESIONAL(char *accion, char *datos, char *retorno) {
    memcpy(retorno, tratar("CATEGOR.TXT", "", 0, datos, 9, accion[0], 0, 0, datos, 39, 0), 2);
}

static void imputacion(const char *fichero, char *tabla, char *datos, size_t ld, char *retorno) {
    const char *r = tratar(fichero, tabla, 2, datos, 10, 'L', 0, 0, datos, ld, 2);
    retorno50(retorno, r[0] == 'O' ? "OK" : "Registro de imputacion no encontrado");
}

void NOBTENERREG2TABLAIMPUTACION(char *tabla, char *datos, char *retorno) {
    imputacion("IMPARBOL.TXT", tabla, datos, 100, retorno);
}

void NOBTENERREG1TABLAIMPUTACION(char *tabla, char *datos, char *retorno) {
    imputacion("IMPNODOS.TXT", tabla, datos, 40, retorno);
}

void NTRATAINCIDENCIA(char *empresa, char *accion, char *datos, char *retorno) {
    char l[LINEA], linea[5 + 48 + 2] = {0};
    FILE *f;
    if (buscar("TRABAJAD.TXT", empresa, 5, datos + 8, 6, 'L', 0, 0, l)[0] != 'O') {
        retorno50(retorno, "El trabajador no existe en la empresa");
        return;
    }
    memcpy(linea, empresa, 5);
    copiar(linea + 5, datos, 48);
    linea[53] = '\n';
    if (!(f = fopen("INCIDENC.TXT", "a"))) {
        retorno50(retorno, "No se ha podido grabar la incidencia");
        return;
    }
    fputs(linea, f);
    fclose(f);
    retorno50(retorno, "OK");
}
