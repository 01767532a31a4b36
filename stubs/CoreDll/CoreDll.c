/* Stand-in for the Windows CE system library CoreDll.dll, built as libCoreDll.so (Mono finds it for
 * DllImport "CoreDll.dll"). Only PlaySound, the one function the suite calls (PocketControl.PlaySound).
 * There is no sound device here: PlaySound answers success and writes to stderr what it was asked to
 * play, the file name, or the byte count of a wave held in memory (read from its RIFF header, as the
 * real function does). Memory that is not a RIFF wave is refused, as by the real function. */
#include <stdio.h>
#include <string.h>

#define SND_MEMORY 0x4

int PlaySound(const char *sound, void *module, int flags)
{
    const unsigned char *b = (const unsigned char *)sound;
    (void)module;
    if (sound == NULL)
        return 1; /* stops the sound playing: nothing plays here */
    if (flags & SND_MEMORY) {
        if (memcmp(b, "RIFF", 4) != 0) {
            fprintf(stderr, "PlaySound: memory data is not a RIFF wave\n");
            return 0;
        }
        unsigned long n = b[4] | b[5] << 8 | b[6] << 16 | (unsigned long)b[7] << 24;
        fprintf(stderr, "PlaySound: %lu bytes from memory (flags 0x%x)\n", n + 8, flags);
    } else {
        fprintf(stderr, "PlaySound: %s (flags 0x%x)\n", sound, flags);
    }
    return 1;
}
