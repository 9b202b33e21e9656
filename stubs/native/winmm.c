/* Stand-in for the Windows library winmm (the sound device), which is not rebuilt: a plain
 * stand-in that lets cls_FileUtilities.PlayResourceWav run; it plays nothing and reports success. */
int PlaySound(const void *sound, void *module, unsigned flags)
{
    return 1;
}
