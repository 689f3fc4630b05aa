/* Stand-in for the Windows user32.dll calls that the plug-ins import (built as libuser32.so).
   No window manager stands behind them, so they give plain answers. */
void *GetForegroundWindow(void) { return 0; }
int SetForegroundWindow(void *hWnd) { return 0; }
int SendMessage(void *hWnd, int msg, int wParam, int lParam) { return 0; }
int ReleaseCapture(void) { return 1; }
