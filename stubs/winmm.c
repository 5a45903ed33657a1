/* Stand-in for Windows' winmm.dll (the sound device), built by ShellStandIn.vbproj into a native
   library named winmm.dll that Mono loads beside ExplorerControls.dll. PlaySound takes the WAV
   that Sounds.Click hands it in memory and reports success; no sound is played. */
int PlaySound(const void *sound, void *module, int flags)
{
    return sound != 0;
}
