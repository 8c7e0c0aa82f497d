/*
 * Stand-in for the licence libraries, built as omenuapl.dll, menuli32.dll and a3asestart.dll.
 * It grants no licence: TratarMENUAPL leaves leerMochila "S" (the dongle must be read),
 * MenuSproLicEx finds no dongle (the contract version stays blank, the count 0) and the licence
 * server, A3AseAppLicIni, always refuses.
 */
void TratarMENUAPL(char *funcion, char *caminoTablas, char *aplicacion, char *tablaNiveles,
                   char *tablaRedMon, char *leerMochila, int *tablaPuestos, int *nPuestos) {}

void MenuPathTablas(char *caminoTablas) {}

void MenuSproLicEx(char *aplicacion, char *version, int *nPuestos) { *nPuestos = 0; }

int A3AseAppLicIni(char *pathAplicacion, char *codAplicacionLicencia) { return 0; }

void A3AseAppLicFin(void) {}
