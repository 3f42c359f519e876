/* Stand-in for a satellite receiver on a serial port. It makes a pseudo-terminal, links it as
   COMn in the folder that COM_PORT_DIR names (the folder the Rs232 stand-in reads; else the
   current folder), and answers frmMain's commands in both command sets. It prints its channel
   at the start and after each change. Usage: receiver PORT CHANNEL. SIGTERM or SIGINT ends it
   and removes the link. */
#define _GNU_SOURCE
#include <fcntl.h>
#include <signal.h>
#include <stdio.h>
#include <stdlib.h>
#include <termios.h>
#include <unistd.h>

static char link_path[4096];
static int master;

static void quit(int signal)
{
    unlink(link_path);
    _exit(0);
}

static unsigned char next_byte(void)
{
    unsigned char byte;
    if (read(master, &byte, 1) != 1)
        quit(0);
    return byte;
}

static void reply(const unsigned char *bytes, int count)
{
    if (write(master, bytes, count) != count)
        quit(0);
}

int main(int argc, char **argv)
{
    if (argc < 3) {
        fprintf(stderr, "usage: receiver PORT CHANNEL\n");
        return 2;
    }
    int channel = atoi(argv[2]);
    const char *folder = getenv("COM_PORT_DIR");
    snprintf(link_path, sizeof link_path, "%s/COM%s", folder && *folder ? folder : ".", argv[1]);

    master = posix_openpt(O_RDWR | O_NOCTTY);
    grantpt(master);
    unlockpt(master);
    /* Holding the terminal side open keeps reads from failing while no program has the port. */
    int terminal = open(ptsname(master), O_RDWR | O_NOCTTY);
    struct termios raw;
    tcgetattr(terminal, &raw);
    cfmakeraw(&raw);
    tcsetattr(terminal, TCSANOW, &raw);
    unlink(link_path);
    if (symlink(ptsname(master), link_path) < 0) {
        perror(link_path);
        return 1;
    }
    signal(SIGTERM, quit);
    signal(SIGINT, quit);
    printf("COM%s: channel %d\n", argv[1], channel);
    fflush(stdout);

    const unsigned char ack = 0xF0, done[] = {0xF0, 0xF2, 0xF4};
    for (;;) {
        if (next_byte() != 0xFA)
            continue;
        unsigned char command = next_byte();
        if (command == 0x82 || command == 0x02) {          /* power on */
            reply(&ack, 1);
        } else if (command == 0xA6 || command == 0x46) {   /* change channel */
            int high = next_byte(), low = next_byte();
            if (command == 0xA6) {
                next_byte();
                next_byte();
            }
            channel = high * 256 + low;
            reply(done, 3);
            printf("COM%s: channel %d\n", argv[1], channel);
            fflush(stdout);
        } else if (command == 0x87) {                      /* get channel, new set */
            unsigned char answer[] = {0xF0, channel >> 8, channel & 0xFF, 0xFF, 0xFF, 0xF4};
            reply(answer, 6);
        } else if (command == 0x07) {                      /* get channel, old set */
            unsigned char answer[] = {0xF0, channel >> 8, channel & 0xFF, 0xF4};
            reply(answer, 4);
        }
    }
}
