/* Stand-in for user32.dll's GetAsyncKeyState on Mono/X11: answers the real state of F1..F12 from the X keymap; mapped in by a dllmap in the program's .config. */
#include <X11/Xlib.h>
#include <X11/keysym.h>

#define VK_F1 0x70
#define VK_F12 0x7B

short GetAsyncKeyState(int vKey)
{
    static Display *dpy = NULL;
    char keys[32];
    KeyCode kc;

    if (vKey < VK_F1 || vKey > VK_F12)
        return 0;
    if (dpy == NULL && (dpy = XOpenDisplay(NULL)) == NULL)
        return 0;
    kc = XKeysymToKeycode(dpy, XK_F1 + (vKey - VK_F1));
    if (kc == 0)
        return 0;
    XQueryKeymap(dpy, keys);
    return (keys[kc / 8] & (1 << (kc % 8))) ? (short)0x8000 : 0;
}
