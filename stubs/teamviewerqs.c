/* Stand-in for the remote-support tool teamviewerqs.exe: prints that it ran, then ends after a
 * few seconds. */
#include <stdio.h>
#include <unistd.h>

int main(void)
{
    puts("teamviewerqs.exe ran");
    fflush(stdout);
    sleep(5);
    return 0;
}
