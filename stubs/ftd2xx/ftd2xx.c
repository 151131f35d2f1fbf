/*
 * Stand-in for FTDI's D2XX library (ftd2xx), built for the tests and the example of this
 * project. It presents one FTDI adapter whose bytes go to, and come from, a TCP device
 * stand-in on this machine; the environment variable FTD2XX_STANDIN names it as host:port
 * (e.g. 127.0.0.1:13000). Without that variable no adapter is present.
 * Only the 12 entry points that 009_WinUsbFtdi/src/USB.cs imports are exported.
 */
#include <arpa/inet.h>
#include <netinet/in.h>
#include <poll.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/ioctl.h>
#include <sys/socket.h>
#include <unistd.h>

enum { FT_OK = 0, FT_INVALID_HANDLE = 1, FT_DEVICE_NOT_FOUND = 2, FT_DEVICE_NOT_OPENED = 3, FT_IO_ERROR = 4 };
enum { FT_OPEN_BY_SERIAL_NUMBER = 1, FT_OPEN_BY_LOCATION = 4 };

#define LOCATION_ID 0x1234u
#define SERIAL "STANDIN1"
#define DESCRIPTION "FT232R USB UART"

typedef struct { int fd; unsigned read_timeout; } port_t;

static const char *standin(void) { return getenv("FTD2XX_STANDIN"); }

int FT_CreateDeviceInfoList(int *count)
{
    *count = standin() ? 1 : 0;
    return FT_OK;
}

int FT_GetDeviceInfoDetail(int index, unsigned *flags, unsigned *type, unsigned *id, unsigned *loc_id,
                           char *serial, char *description, void **handle)
{
    if (index != 0 || !standin())
        return FT_DEVICE_NOT_FOUND;
    *flags = 0;
    *type = 5; /* FT_DEVICE_232R */
    *id = 0x04036001;
    *loc_id = LOCATION_ID;
    strcpy(serial, SERIAL);
    strcpy(description, DESCRIPTION);
    *handle = NULL;
    return FT_OK;
}

int FT_OpenEx(void *arg, unsigned mode, void **handle)
{
    const char *target = standin();
    if (!target)
        return FT_DEVICE_NOT_FOUND;
    if ((mode == FT_OPEN_BY_LOCATION && (uintptr_t)arg != LOCATION_ID) ||
        (mode == FT_OPEN_BY_SERIAL_NUMBER && strcmp((const char *)arg, SERIAL) != 0) ||
        (mode != FT_OPEN_BY_LOCATION && mode != FT_OPEN_BY_SERIAL_NUMBER))
        return FT_DEVICE_NOT_FOUND;

    char host[64];
    const char *colon = strrchr(target, ':');
    if (!colon || colon - target >= (long)sizeof host)
        return FT_DEVICE_NOT_FOUND;
    memcpy(host, target, colon - target);
    host[colon - target] = 0;

    struct sockaddr_in addr = { .sin_family = AF_INET, .sin_port = htons((uint16_t)atoi(colon + 1)) };
    if (inet_pton(AF_INET, host, &addr.sin_addr) != 1)
        return FT_DEVICE_NOT_FOUND;
    int fd = socket(AF_INET, SOCK_STREAM, 0);
    if (fd < 0 || connect(fd, (struct sockaddr *)&addr, sizeof addr) != 0) {
        if (fd >= 0)
            close(fd);
        return FT_DEVICE_NOT_OPENED;
    }
    port_t *port = malloc(sizeof *port);
    port->fd = fd;
    port->read_timeout = 0;
    *handle = port;
    return FT_OK;
}

int FT_Close(port_t *port)
{
    if (!port)
        return FT_INVALID_HANDLE;
    close(port->fd);
    free(port);
    return FT_OK;
}

int FT_SetBaudRate(port_t *port, int baudrate) { (void)baudrate; return port ? FT_OK : FT_INVALID_HANDLE; }

int FT_SetDataCharacteristics(port_t *port, unsigned char bits, unsigned char stop_bits, unsigned char parity)
{
    (void)bits; (void)stop_bits; (void)parity;
    return port ? FT_OK : FT_INVALID_HANDLE;
}

int FT_SetFlowControl(port_t *port, unsigned mode, unsigned char xon, unsigned char xoff)
{
    (void)mode; (void)xon; (void)xoff;
    return port ? FT_OK : FT_INVALID_HANDLE;
}

int FT_SetTimeouts(port_t *port, unsigned read_timeout, unsigned write_timeout)
{
    (void)write_timeout;
    if (!port)
        return FT_INVALID_HANDLE;
    port->read_timeout = read_timeout;
    return FT_OK;
}

int FT_GetQueueStatus(port_t *port, int *available)
{
    if (!port)
        return FT_INVALID_HANDLE;
    *available = 0;
    return ioctl(port->fd, FIONREAD, available) == 0 ? FT_OK : FT_IO_ERROR;
}

/* Drops what has arrived and not been read (the driver purges RX before each write). */
int FT_Purge(port_t *port, unsigned mask)
{
    (void)mask;
    if (!port)
        return FT_INVALID_HANDLE;
    char buffer[256];
    int available;
    while (FT_GetQueueStatus(port, &available) == FT_OK && available > 0)
        if (recv(port->fd, buffer, sizeof buffer, MSG_DONTWAIT) <= 0)
            break;
    return FT_OK;
}

int FT_Write(port_t *port, const unsigned char *data, int length, int *written)
{
    if (!port)
        return FT_INVALID_HANDLE;
    *written = 0;
    while (*written < length) {
        ssize_t n = send(port->fd, data + *written, length - *written, MSG_NOSIGNAL);
        if (n <= 0)
            return FT_IO_ERROR;
        *written += (int)n;
    }
    return FT_OK;
}

/* Reads length bytes, or what came within the read timeout set by FT_SetTimeouts. */
int FT_Read(port_t *port, unsigned char *data, int length, int *read_count)
{
    if (!port)
        return FT_INVALID_HANDLE;
    *read_count = 0;
    struct pollfd pfd = { .fd = port->fd, .events = POLLIN };
    while (*read_count < length && poll(&pfd, 1, (int)port->read_timeout) > 0) {
        ssize_t n = recv(port->fd, data + *read_count, length - *read_count, 0);
        if (n <= 0)
            break;
        *read_count += (int)n;
    }
    return FT_OK;
}
