/* Stand-in for Windows' user32 under Mono: only SystemParametersInfo, which keeps the
   beep setting given with SPI_SETBEEP and answers TRUE for it. */
#define SPI_SETBEEP 0x2

static unsigned int beep = 1;

int SystemParametersInfo(unsigned int uAction, unsigned int uParam, void *pvParam, unsigned int fWinIni)
{
    if (uAction != SPI_SETBEEP)
        return 0;
    beep = uParam;
    return 1;
}
