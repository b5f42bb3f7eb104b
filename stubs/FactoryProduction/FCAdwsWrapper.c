/* Stand-in for the host's sign-in library FCAdwsWrapper.dll (part 012's AdwsAuthentication):
   the sign-in service is not rebuilt. initialize records that it was called; get_token then
   hands out the bearer token of the setting FP_TOKEN (default "local-token"), and NULL before
   initialize. Mono loads it in the DLL's place (dllmap in FusionProduction.dll.config). */
#include <stdlib.h>

static int initialized;

int initialize(const char *fcPath, short server, const char *oxygenKey, const char *oxygenSecret,
               const char *oauth2Key, const char *oauth2Secret)
{
    initialized = fcPath != NULL;
    return initialized;
}

const char *get_token(const char *scope)
{
    const char *token = getenv("FP_TOKEN");
    if (!initialized) return NULL;
    return token != NULL ? token : "local-token";
}
