/* Stand-in for the few user32 calls of LogicFitBoxControl and NumBoxControl, built into
 * libuser32.so beside the program so that Mono finds it for "user32" and "user32.dll".
 * There is no Windows desktop under Mono: the calls do nothing and answer 0, and the boxes
 * simply draw no sizing outline. */
typedef struct { int left, top, right, bottom; } RECT;

int SetCapture(int hwnd) { return 0; }
int ReleaseCapture(void) { return 0; }
int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags) { return 0; }
int GetWindowRect(int hwnd, RECT *r) { r->left = r->top = r->right = r->bottom = 0; return 0; }
int GetMessagePos(void) { return 0; }
int GetDC(int hwnd) { return 0; }
int ReleaseDC(int hwnd, int hdc) { return 0; }
int InvertRect(int hdc, const RECT *r) { return 0; }
int SendMessageA(int hwnd, int msg, int wparam, int lparam) { return 0; }
