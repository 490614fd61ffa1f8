/* Stand-in for user32.dll's GetAsyncKeyState under Mono: the keyboard, a device this machine lacks.
   No key is ever held down, so every key reads as up (0). */
short GetAsyncKeyState(int vKey)
{
    (void)vKey;
    return 0;
}
