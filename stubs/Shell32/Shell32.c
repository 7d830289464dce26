/* Stand-in for the Windows shell library shell32.dll: Shell_NotifyIcon, the notification area
   (tray) icon that part 047 adds, changes and deletes. Mono's windows are no native windows that a
   tray could call back, so there is no tray here: each call is taken (TRUE) and nothing is shown. */
int Shell_NotifyIcon(int message, void *data)
{
    return 1;
}
