/* Stand-in for user32.dll's SystemParametersInfo, which cannot be had here (no Windows): the one
 * call the suite declares (ResourceHandler: keyboard cues, focus border height, cursor reload).
 * It keeps the system-wide parameters that are set in this process's memory; as in user32, the
 * value set is pvParam itself, and SPI_GETFOCUSBORDERHEIGHT writes the height where pvParam
 * points. SPI_SETCURSORS counts the reloads of the system cursors. Built by user32.targets with
 * the machine's gcc as libuser32.so, which Mono loads for "user32.dll". Returns 1 (success), 0
 * for other actions. */
#define SPI_SETCURSORS 0x0057
#define SPI_SETKEYBOARDCUES 0x100B
#define SPI_GETFOCUSBORDERHEIGHT 0x2010
#define SPI_SETFOCUSBORDERHEIGHT 0x2011

static int keyboard_cues = 0, focus_border_height = 1, cursor_reloads = 0;

int SystemParametersInfo(unsigned int action, unsigned int uiParam, void *pvParam, unsigned int winIni)
{
    switch (action)
    {
    case SPI_SETKEYBOARDCUES: keyboard_cues = (int)(long)pvParam; return 1;
    case SPI_GETFOCUSBORDERHEIGHT: *(unsigned int *)pvParam = focus_border_height; return 1;
    case SPI_SETFOCUSBORDERHEIGHT: focus_border_height = (int)(long)pvParam; return 1;
    case SPI_SETCURSORS: cursor_reloads++; return 1;
    default: return 0;
    }
}
