/*
 * Stand-in for A3ENVVARS.DLL, which prepares the payroll application's environment. There is
 * nothing to prepare here: A3EstablecerEntorno returns.
 */
void A3EstablecerEntorno(void) {}
