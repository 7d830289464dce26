/* Stand-in for the native licensing administration library KAdminServices.dll: the one entry
   point that the console calls directly. There is no earlier licence to restore, so it does nothing. */
void KAdminServics_RestoreFromUpgrade(void)
{
}
