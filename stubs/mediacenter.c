/* Stand-in for Media Center with its TunerTracker plug-in. While it runs it holds the shared
   memory "TunerTracker" (tuner 1's channel as a 16-bit little-endian number at offset 0, tuner
   2's at offset 4; 0 means not in use) and shows a window of class "eHome Render Window" titled
   "Media Center". Usage: mediacenter [CHANNEL1 CHANNEL2]; each line "CHANNEL1 CHANNEL2" on its
   input sets both channels. At the end of its input, or on SIGTERM or SIGINT, it removes both. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <fcntl.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <sys/mman.h>
#include <unistd.h>

#define NAME "/TunerTracker"
#define SIZE 10

static unsigned char *memory;

static void set_channels(int channel1, int channel2)
{
    memory[0] = channel1 & 0xFF;
    memory[1] = (channel1 >> 8) & 0xFF;
    memory[4] = channel2 & 0xFF;
    memory[5] = (channel2 >> 8) & 0xFF;
    printf("Tuner 1: %d, Tuner 2: %d\n", channel1, channel2);
    fflush(stdout);
}

static void quit(int signal)
{
    shm_unlink(NAME);
    _exit(0);
}

int main(int argc, char **argv)
{
    Display *display = XOpenDisplay(NULL);
    if (!display) {
        fprintf(stderr, "mediacenter: cannot open the X display\n");
        return 1;
    }
    int fd = shm_open(NAME, O_RDWR | O_CREAT, 0644);
    if (fd < 0 || ftruncate(fd, SIZE) < 0) {
        perror("mediacenter: " NAME);
        return 1;
    }
    memory = mmap(NULL, SIZE, PROT_READ | PROT_WRITE, MAP_SHARED, fd, 0);
    signal(SIGTERM, quit);
    signal(SIGINT, quit);

    Window window = XCreateSimpleWindow(display, DefaultRootWindow(display), 0, 0, 320, 240, 0, 0, 0);
    XClassHint hint = {"eHome Render Window", "eHome Render Window"};
    XSetClassHint(display, window, &hint);
    XStoreName(display, window, "Media Center");
    XMapWindow(display, window);
    XFlush(display);

    set_channels(argc > 2 ? atoi(argv[1]) : 0, argc > 2 ? atoi(argv[2]) : 0);
    int channel1, channel2;
    char line[64];
    while (fgets(line, sizeof line, stdin))
        if (sscanf(line, "%d %d", &channel1, &channel2) == 2)
            set_channels(channel1, channel2);
    quit(0);
}
