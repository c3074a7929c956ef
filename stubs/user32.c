/* Stand-in for the two functions of Windows' user32 that src/Hauptform.vb declares (Move window).
   Mono loads libuser32.so from LD_LIBRARY_PATH for Lib "user32". ReleaseCapture has nothing to release
   here. SendMessageA with WM_NCLBUTTONDOWN and HTCAPTION moves the form's top-level X window with the
   pointer until the left button is released, as Windows does for a drag on a caption; Mono then updates
   the form's Location. Build: gcc -shared -fPIC -o libuser32.so user32.c -lX11 */
#include <X11/Xlib.h>
#include <unistd.h>

#define WM_NCLBUTTONDOWN 0xA1
#define HTCAPTION 2

int ReleaseCapture(void)
{
    return 1;
}

int SendMessageA(int hwnd, int msg, int wparam, int lparam)
{
    Display *display;
    Window window = (Window)(unsigned int)hwnd, root, parent, child, *children;
    unsigned int count, mask;
    int startX, startY, x, y, windowX, windowY;
    XWindowAttributes attributes;

    if (msg != WM_NCLBUTTONDOWN || wparam != HTCAPTION || !(display = XOpenDisplay(NULL)))
        return 0;
    /* the top-level window is the one whose parent is the root */
    while (XQueryTree(display, window, &root, &parent, &children, &count)) {
        if (children)
            XFree(children);
        if (parent == root)
            break;
        window = parent;
    }
    XGetWindowAttributes(display, window, &attributes);
    XQueryPointer(display, root, &root, &child, &startX, &startY, &windowX, &windowY, &mask);
    while (XQueryPointer(display, root, &root, &child, &x, &y, &windowX, &windowY, &mask) && (mask & Button1Mask)) {
        XMoveWindow(display, window, attributes.x + x - startX, attributes.y + y - startY);
        XFlush(display);
        usleep(10000);
    }
    XCloseDisplay(display);
    return 0;
}
