/* Stand-in for the CAD system's native user data library userdata.dll: the product's user interface
   language, which names the language folder of the product's support files. The stand-in's product
   runs in one language, en-US. */
const char *acudGetProductUILanguage(void)
{
    return "en-US";
}
