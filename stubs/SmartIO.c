/* Stand-in for the board's SmartIO.dll, built as libSmartIO.so beside VALDEBEX.exe. There is
 * no screen light here, so switching it does nothing. */
void SIOBackLightON(void) {}

void SIOBackLightOFF(void) {}
