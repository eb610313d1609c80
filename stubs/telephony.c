/* Stand-in for the TAPI client telephony.exe: listens on this machine on the dialer port (the
 * second field of "connectorport|dialerport|user|..."; 9295 without an argument), answers
 * REGISTER_CONNECTOR with REGISTER_CONNECTOR_OK and prints every line it receives. */
#include <arpa/inet.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

int main(int argc, char **argv)
{
    int port = 9295, server, client, one = 1;
    struct sockaddr_in addr;
    char line[1024];
    FILE *in;
    if (argc > 1 && strchr(argv[1], '|') != NULL) port = atoi(strchr(argv[1], '|') + 1);
    server = socket(AF_INET, SOCK_STREAM, 0);
    setsockopt(server, SOL_SOCKET, SO_REUSEADDR, &one, sizeof one);
    memset(&addr, 0, sizeof addr);
    addr.sin_family = AF_INET;
    addr.sin_port = htons(port);
    addr.sin_addr.s_addr = htonl(INADDR_LOOPBACK);
    if (bind(server, (struct sockaddr *)&addr, sizeof addr) != 0 || listen(server, 1) != 0) {
        perror("telephony.exe");
        return 1;
    }
    printf("telephony.exe %s listening on port %d\n", argc > 1 ? argv[1] : "", port);
    fflush(stdout);
    while ((client = accept(server, NULL, NULL)) >= 0) {
        in = fdopen(client, "r");
        while (fgets(line, sizeof line, in) != NULL) {
            line[strcspn(line, "\r\n")] = 0;
            printf("telephony.exe received %s\n", line);
            fflush(stdout);
            if (strcmp(line, "REGISTER_CONNECTOR") == 0) write(client, "REGISTER_CONNECTOR_OK\r\n", 23);
        }
        fclose(in);
    }
    return 0;
}
