/* Stand-in for user32.dll's GetKeyState, for Seguridad under Mono on X11 (Usuarios and
   UsuariosContraseña ask it whether Caps Lock is on). Seguridad.exe.config maps user32.dll to the
   libuser32.so built from this file. Like the original it sets the low bit when the lock key
   (VK_CAPITAL, VK_NUMLOCK, VK_SCROLL) is toggled on; it reads the keyboard's indicators. */
#include <X11/XKBlib.h>

int GetKeyState(int nVirtKey)
{
    const char *nombre;
    Display *pantalla;
    Bool encendido = False;

    switch (nVirtKey) {
    case 0x14: nombre = "Caps Lock"; break;
    case 0x90: nombre = "Num Lock"; break;
    case 0x91: nombre = "Scroll Lock"; break;
    default: return 0;
    }
    pantalla = XOpenDisplay(NULL);
    if (pantalla == NULL) return 0;
    XkbGetNamedIndicator(pantalla, XInternAtom(pantalla, nombre, False), NULL, &encendido, NULL, NULL);
    XCloseDisplay(pantalla);
    return encendido ? 1 : 0;
}
