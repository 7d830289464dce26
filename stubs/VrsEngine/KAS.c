/* Stand-in for the image engine's settings library KAS.dll: a bag of named DWORD settings, each under an
   attribute name. KAS_SetSettingDword is what part 060 calls; the engine's stand-in (VrsCmd) makes the bag
   and reads it back with the other three. Return codes: 0 done, 1 no bag or name, 2 bag full, 3 not set. */
#include <stdlib.h>
#include <string.h>

#define KAS_MAX_SETTINGS 64
#define KAS_MAX_NAME 128

typedef struct { char name[KAS_MAX_NAME]; char attribute[KAS_MAX_NAME]; int value; } KasSetting;
typedef struct { int count; KasSetting settings[KAS_MAX_SETTINGS]; } KasBag;

void *KAS_CreateBag(void) { return calloc(1, sizeof(KasBag)); }

void KAS_DestroyBag(void *bag) { free(bag); }

static KasSetting *find(KasBag *bag, const char *name, const char *attribute)
{
	for (int i = 0; i < bag->count; i++)
		if (!strcmp(bag->settings[i].name, name) && !strcmp(bag->settings[i].attribute, attribute))
			return &bag->settings[i];
	return NULL;
}

int KAS_SetSettingDword(void *handle, const char *name, const char *attribute, int value)
{
	KasBag *bag = handle;
	if (!bag || !name || !attribute || strlen(name) >= KAS_MAX_NAME || strlen(attribute) >= KAS_MAX_NAME)
		return 1;
	KasSetting *setting = find(bag, name, attribute);
	if (!setting) {
		if (bag->count == KAS_MAX_SETTINGS)
			return 2;
		setting = &bag->settings[bag->count++];
		strcpy(setting->name, name);
		strcpy(setting->attribute, attribute);
	}
	setting->value = value;
	return 0;
}

int KAS_GetSettingDword(void *handle, const char *name, const char *attribute, int *value)
{
	KasBag *bag = handle;
	if (!bag || !name || !attribute)
		return 1;
	KasSetting *setting = find(bag, name, attribute);
	if (!setting)
		return 3;
	*value = setting->value;
	return 0;
}
