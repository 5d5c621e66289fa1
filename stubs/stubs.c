/* Stand-ins for the Windows DLLs that can't be had here, mapped by <dllmap> in src/App.config:
   .\WeChat\WeChatHelper.dll (WeChatHelperMain) and qqsqlre.dll (qqTableRecovery) list the files of a folder;
   User32.dll (SendMessage) stands in for the parent program's window and prints its WM_COPYDATA messages. */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <sys/stat.h>

typedef void (*text_cb)(const char *);
typedef void (*number_cb)(int);
typedef struct { int dwData; int cbData; const char *lpData; } COPYDATASTRUCT;

static int is_file(const struct dirent *entry) { return entry->d_type == DT_REG; }

/* Calls item with each file of dir (with its size in bytes when with_size), progress with the percent done. */
static int list_files(const char *dir, text_cb err, text_cb item, number_cb progress, int with_size)
{
    struct dirent **names;
    struct stat st;
    char text[4096];
    int count = scandir(dir, &names, is_file, alphasort);
    if (count < 0) {
        snprintf(text, sizeof text, "can't read the folder %s", dir);
        err(text);
        return -1;
    }
    for (int i = 0; i < count; i++) {
        snprintf(text, sizeof text, "%s/%s", dir, names[i]->d_name);
        if (!with_size || stat(text, &st) != 0) snprintf(text, sizeof text, "%s", names[i]->d_name);
        else snprintf(text, sizeof text, "%s %lld", names[i]->d_name, (long long)st.st_size);
        item(text);
        progress((i + 1) * 100 / count);
        free(names[i]);
    }
    free(names);
    return count;
}

int WeChatHelperMain(const char *cmdLine, text_cb record, number_cb progress, text_cb err)
{
    return list_files(cmdLine, err, record, progress, 0);
}

int qqTableRecovery(const char *dbDir, text_cb err, text_cb result, number_cb progress)
{
    return list_files(dbDir, err, result, progress, 1);
}

int SendMessage(int hWnd, int Msg, int wParam, COPYDATASTRUCT *lParam)
{
    printf("%d %d %s\n", hWnd, lParam->dwData, lParam->lpData);
    fflush(stdout);
    return 1;
}
