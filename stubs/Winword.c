/* Stand-in for Microsoft Word, a host program that is not to be had here: it prints the
   arguments it got and stays open until it is ended. Built as Winword.exe, so that Mono names
   its process "Winword" as Windows names Word's. */
#include <stdio.h>
#include <unistd.h>

int main(int argc, char **argv)
{
    printf("Winword.exe started with:");
    for (int i = 1; i < argc; i++)
        printf(" %s", argv[i]);
    printf("\n");
    fflush(stdout);
    for (;;)
        pause();
}
