/* Stand-in for the game (Game.exe), the host program that Twitter投稿ツール starts and watches.
   It does nothing but run until it is ended; write messages into the message file by hand. */
#include <unistd.h>

int main(void)
{
    for (;;)
        pause();
}
