/* Stand-in for Windows' netapi32 (libnetapi32.so), holding only the two functions that
 * Service1 declares. Both hand on to Samba's libnetapi (libnetapi.so.1), which asks the named
 * server's srvsvc for its time of day over SMB; its TIME_OF_DAY_INFO has the same twelve 32-bit
 * fields as Service1's structure. Samba's functions are reached through dlsym, so that this
 * file's NetRemoteTOD is the only one of that name. */
#include <dlfcn.h>
#include <iconv.h>
#include <stddef.h>
#include <stdint.h>

static void *samba(const char *name)
{
    static void *lib;
    if (!lib)
        lib = dlopen("libnetapi.so.1", RTLD_NOW | RTLD_LOCAL);
    return lib ? dlsym(lib, name) : NULL;
}

/* ServerName comes from Mono as UTF-16; Samba takes UTF-8. */
uint32_t NetRemoteTOD(const uint16_t *server_name, uint8_t **buffer)
{
    static void *ctx;
    uint32_t (*init)(void **) = samba("libnetapi_init");
    uint32_t (*set_username)(void *, const char *) = samba("libnetapi_set_username");
    uint32_t (*set_password)(void *, const char *) = samba("libnetapi_set_password");
    uint32_t (*remote_tod)(const char *, uint8_t **) = samba("NetRemoteTOD");
    char name[1024] = "";
    char *in = (char *)server_name, *out = name;
    size_t in_left = 0, out_left = sizeof name - 1;
    iconv_t cd;

    if (!init || !set_username || !set_password || !remote_tod)
        return 126; /* ERROR_MOD_NOT_FOUND */
    if (!ctx) {
        /* Anonymous credentials, or Samba's client asks for a password on the terminal. */
        if (init(&ctx) != 0)
            return 126;
        set_username(ctx, "");
        set_password(ctx, "");
    }
    while (server_name[in_left / 2])
        in_left += 2;
    cd = iconv_open("UTF-8", "UTF-16LE");
    iconv(cd, &in, &in_left, &out, &out_left);
    iconv_close(cd);
    *out = '\0';
    return remote_tod(name, buffer);
}

uint32_t NetApiBufferFree(void *buffer)
{
    uint32_t (*buffer_free)(void *) = samba("NetApiBufferFree");
    return buffer_free ? buffer_free(buffer) : 126;
}
