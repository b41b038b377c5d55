/* Stand-in for Windows' winmm.dll, built as libwinmm.so so that Mono loads it for "winmm.dll".
   Cl_Lightning_Ctrl only asks it for a 1 ms timer resolution around an open port
   (timeBeginPeriod / timeEndPeriod). Linux timers need no such request, so both succeed and
   return 0, winmm's "no error". */
int timeBeginPeriod(int period) { (void)period; return 0; }
int timeEndPeriod(int period) { (void)period; return 0; }
