/*
 * Stand-in for the winmm.dll call of 001 CommHigh (CommBase.SetVolumePlaySound and
 * clsCommunicationBaseHandler.setVolumePlaySound): the wave output volume set before a result
 * sound plays. Under Mono the sounds themselves play through System.Media.SoundPlayer (silent
 * where the machine has no sound device); there is no Windows wave mixer, so this library stands
 * in for it: it takes the volume (left channel in the low word, right channel in the high word,
 * 0..0xFFFF each), keeps it as the device volume and reports it on standard output, and answers
 * MMSYSERR_NOERROR. Built by stubs/WinMM/WinMM.targets into libwinmmstub.so;
 * GarroVik.CommHigh.dll.config maps winmm.dll to it.
 */
#include <stdint.h>
#include <stdio.h>

static uint32_t deviceVolume = 0xFFFFFFFFu;

/* MMRESULT waveOutSetVolume(HWAVEOUT hwo, DWORD dwVolume) */
int32_t waveOutSetVolume(void *hwo, uint32_t dwVolume)
{
    (void)hwo;
    deviceVolume = dwVolume;
    printf("winmm: wave output volume left %u, right %u\n", deviceVolume & 0xFFFFu, deviceVolume >> 16);
    fflush(stdout);
    return 0; /* MMSYSERR_NOERROR */
}
