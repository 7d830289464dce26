/* Stand-in for the Windows COM library ole32.dll (CoCreateInstance), with the one COM server that
   part 057 creates by its CLSID: the development environment's setup configuration
   (177F0C4A-1CD3-4DE7-A32C-71DBBB9FA36D). No development environment is installed here, so its
   enumeration of setup instances is empty. Every other class is not registered
   (REGDB_E_CLASSNOTREG), as Windows answers for a class that is not installed. The objects are
   static; AddRef and Release keep no count. Mono loads this for DllImport("ole32.dll") when its
   folder is on LD_LIBRARY_PATH. */
#include <stddef.h>
#include <stdlib.h>
#include <string.h>

typedef struct { unsigned int d1; unsigned short d2, d3; unsigned char d4[8]; } GUID;

#define S_OK 0
#define S_FALSE 1
#define E_NOTIMPL ((int)0x80004001)
#define E_NOINTERFACE ((int)0x80004002)
#define E_POINTER ((int)0x80004003)
#define REGDB_E_CLASSNOTREG ((int)0x80040154)

static const GUID CLSID_SetupConfiguration = { 0x177F0C4A, 0x1CD3, 0x4DE7, { 0xA3, 0x2C, 0x71, 0xDB, 0xBB, 0x9F, 0xA3, 0x6D } };
static const GUID IID_IUnknown = { 0x00000000, 0x0000, 0x0000, { 0xC0, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x46 } };
static const GUID IID_ISetupConfiguration = { 0x42843719, 0xDB4C, 0x46C2, { 0x8E, 0x7C, 0x64, 0xF1, 0x81, 0x6E, 0xFD, 0x5B } };
static const GUID IID_ISetupConfiguration2 = { 0x26AAB78C, 0x4A60, 0x49D6, { 0xAF, 0x3B, 0x3C, 0x35, 0xBC, 0x93, 0x36, 0x5D } };
static const GUID IID_IEnumSetupInstances = { 0x6380BCFF, 0x41D3, 0x4B2E, { 0x8B, 0x2E, 0xBF, 0x8A, 0x68, 0x10, 0xC8, 0x48 } };

typedef struct { const void *vtbl; unsigned int refs; } Object;

static int is(const GUID *a, const GUID *b) { return memcmp(a, b, sizeof(GUID)) == 0; }
static unsigned int AddRef(Object *self) { return ++self->refs; }
static unsigned int Release(Object *self)
{
    return self->refs > 0 ? --self->refs : 0;
}
static Object *New(const void *vtbl)
{
    Object *o = malloc(sizeof(Object));
    if (o != NULL)
    {
        o->vtbl = vtbl;
        o->refs = 1;
    }
    return o;
}
static int NotImplemented(void) { return E_NOTIMPL; }

/* IEnumSetupInstances: QueryInterface, AddRef, Release, Next, Skip, Reset, Clone */
static int Enum_QueryInterface(Object *self, const GUID *riid, void **ppv);
static int Enum_Next(Object *self, unsigned int celt, void **rgelt, unsigned int *pceltFetched)
{
    if (pceltFetched != NULL)
        *pceltFetched = 0;
    return S_FALSE;
}
static const void *enum_vtbl[] = { Enum_QueryInterface, AddRef, Release, Enum_Next, NotImplemented, NotImplemented, NotImplemented };

static int QueryInterface(Object *self, const GUID *riid, void **ppv, int supported)
{
    *ppv = supported ? self : NULL;
    if (!supported)
        return E_NOINTERFACE;
    AddRef(self);
    return S_OK;
}

static int Enum_QueryInterface(Object *self, const GUID *riid, void **ppv)
{
    return QueryInterface(self, riid, ppv, is(riid, &IID_IUnknown) || is(riid, &IID_IEnumSetupInstances));
}

/* ISetupConfiguration2: QueryInterface, AddRef, Release, EnumInstances, GetInstanceForCurrentProcess,
   GetInstanceForPath, EnumAllInstances */
static int Config_QueryInterface(Object *self, const GUID *riid, void **ppv)
{
    return QueryInterface(self, riid, ppv,
        is(riid, &IID_IUnknown) || is(riid, &IID_ISetupConfiguration) || is(riid, &IID_ISetupConfiguration2));
}
static int Config_EnumAllInstances(Object *self, Object **ppEnum)
{
    if (ppEnum == NULL)
        return E_POINTER;
    *ppEnum = New(enum_vtbl);
    return S_OK;
}
static const void *config_vtbl[] = { Config_QueryInterface, AddRef, Release, NotImplemented, NotImplemented, NotImplemented, Config_EnumAllInstances };

int CoCreateInstance(const GUID *rclsid, void *pUnkOuter, unsigned int dwClsContext, const GUID *riid, void **ppv)
{
    if (ppv == NULL)
        return E_POINTER;
    *ppv = NULL;
    if (!is(rclsid, &CLSID_SetupConfiguration))
        return REGDB_E_CLASSNOTREG;
    Object *config = New(config_vtbl);
    int hr = Config_QueryInterface(config, riid, ppv);
    Release(config);
    return hr;
}
