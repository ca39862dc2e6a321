/* Stand-in for user32.dll's PostMessage (014 XmlManager.cs: tells the host's window that a request has
   ended, wParam the request, lParam its result) and SendMessage (018 FormSelectKoumoku.cs: the line
   spacing of a rich text box), as the callers declare them. There are no Windows windows here to take
   the messages: PostMessage accepts the message (returns nonzero), SendMessage changes nothing (returns
   0). When USER32_MESSAGE_LOG names a file, each call adds a line "NAME hwnd msg wParam lParam" to it, so
   that a host stand-in or a test can see what was sent. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

static void user32_log(const char *name, intptr_t hwnd, int msg, intptr_t wparam, intptr_t lparam)
{
    const char *path = getenv("USER32_MESSAGE_LOG");
    FILE *f = path && *path ? fopen(path, "a") : NULL;
    if (!f) return;
    fprintf(f, "%s %ld %d %ld %ld\n", name, (long)hwnd, msg, (long)wparam, (long)lparam);
    fclose(f);
}

int PostMessage(intptr_t hwnd, int msg, int wparam, int lparam)
{
    user32_log("PostMessage", hwnd, msg, wparam, lparam);
    return 1;
}

int SendMessage(intptr_t hwnd, int msg, intptr_t wparam, void *lparam)
{
    user32_log("SendMessage", hwnd, msg, wparam, (intptr_t)lparam);
    return 0;
}
