/*
 * Stand-in for mcHID.dll, the Windows HID library, and for the one board it reaches (vendor ID
 * 0x1236, product ID 1). Built with gcc into libmcHID.so, which Mono loads for "mcHID.dll".
 * It is not the real library: the board is the file that the environment variable BOARD_FILE
 * names. The board is plugged in while that file exists. Its lines:
 *   mode wifi | mode bootloader, bootloader_version NN, network NAME PASSWORD, station_ip A.B.C.D
 * Notices reach the host window as WM_HID_EVENT, posted through Mono's X11 driver: a
 * ClientMessage of type "_SWF_PostMessageAtom" becomes a posted window message.
 */
#include <X11/Xlib.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

#define VENDOR_ID 0x1236
#define PRODUCT_ID 1
#define DEVICE_HANDLE 1
#define WM_HID_EVENT (0x8000 + 200)
#define NOTIFY_PLUGGED 1
#define NOTIFY_UNPLUGGED 2
#define NOTIFY_CHANGED 3
#define NOTIFY_READ 4
#define REPORT_SIZE 64
#define QUEUE_SIZE 1024
#define PACKET_SIZE 448         /* BootloadFileParser.PacketSize */
#define PAGE_SIZE 1024          /* BootloadFileParser.FlashPageSize */
#define INFO_PACKET_MARK 0x49   /* BootloadFileParser.InfoPacketMark */
#define ERASE_COMMAND 0x45      /* BootloadFileParser.EraseCommand */
#define FLASH_SIZE 0x20000
#define MAX_NETWORKS 64

struct board {
    int wifi, version, networks;
    char station_ip[64], name[MAX_NETWORKS][64], password[MAX_NETWORKS][64];
};

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *display;
static Window host;
static Atom post_atom;
static pthread_t watcher;
static int running, plugged, notify;
static unsigned char queue[QUEUE_SIZE][REPORT_SIZE];
static int queue_head, queue_count;
/* WiFi module */
static char line[512];
static int line_length, echo_on, joined;
/* bootloader */
static unsigned char packet[PACKET_SIZE], first_info[PACKET_SIZE], flash[FLASH_SIZE];
static int packet_length, boot_state, data_total, data_written;
static struct timespec last_report;

static void post(int notice)
{
    XEvent event;
    if (!display)
        return;
    memset(&event, 0, sizeof event);
    event.xclient.type = ClientMessage;
    event.xclient.window = host;
    event.xclient.message_type = post_atom;
    event.xclient.format = 32;
    event.xclient.data.l[0] = (long)host;
    event.xclient.data.l[1] = WM_HID_EVENT;
    event.xclient.data.l[2] = notice;
    event.xclient.data.l[3] = DEVICE_HANDLE;
    XSendEvent(display, host, False, NoEventMask, &event);
    XFlush(display);
}

static void read_board(struct board *b)
{
    char text[256], word[64];
    FILE *f = fopen(getenv("BOARD_FILE"), "r");
    memset(b, 0, sizeof *b);
    if (!f)
        return;
    while (fgets(text, sizeof text, f)) {
        if (sscanf(text, "mode %63s", word) == 1)
            b->wifi = strcmp(word, "wifi") == 0;
        sscanf(text, "bootloader_version %d", &b->version);
        sscanf(text, "station_ip %63s", b->station_ip);
        if (b->networks < MAX_NETWORKS &&
            sscanf(text, "network %63s %63s", b->name[b->networks], b->password[b->networks]) == 2)
            b->networks++;
    }
    fclose(f);
}

static char *board_path(const char *suffix)
{
    static char path[4096];
    snprintf(path, sizeof path, "%s%s", getenv("BOARD_FILE"), suffix);
    return path;
}

static void queue_report(const unsigned char *report)
{
    if (queue_count == QUEUE_SIZE)
        return;
    memcpy(queue[(queue_head + queue_count++) % QUEUE_SIZE], report, REPORT_SIZE);
    if (notify)
        post(NOTIFY_READ);
}

/* One stream of 64-byte reports, only the last one padded with zeros. */
static void send_stream(const char *text, int length)
{
    unsigned char report[REPORT_SIZE];
    for (int at = 0; at < length; at += REPORT_SIZE) {
        memset(report, 0, sizeof report);
        memcpy(report, text + at, length - at < REPORT_SIZE ? length - at : REPORT_SIZE);
        queue_report(report);
    }
}

/* Reads a quoted AT parameter, undoing the escapes \\ \" \, */
static int parse_quoted(const char **p, char *out, int size)
{
    int n = 0;
    if (**p != '"')
        return 0;
    for ((*p)++; **p && **p != '"'; (*p)++) {
        if (**p == '\\' && (*p)[1])
            (*p)++;
        if (n < size - 1)
            out[n++] = **p;
    }
    out[n] = 0;
    if (**p != '"')
        return 0;
    (*p)++;
    return 1;
}

static void wifi_command(const char *command)
{
    static char out[8192];
    char name[128], password[128], *dot;
    const char *p, *failure = "ERROR";
    int n = 0, channel, encryption, ok = 0;
    struct board b;
    FILE *log = fopen(board_path(".log"), "a");

    if (log) {
        fprintf(log, "%s\n", command);
        fclose(log);
    }
    read_board(&b);
    if (echo_on)
        n += snprintf(out + n, sizeof out - n, "%s\r\n", command);

    if (!strncmp(command, "AT+CWMODE_DEF=", 14) || !strncmp(command, "AT+CWDHCP_DEF=", 14) ||
        !strncmp(command, "AT+CIPSTA_DEF=\"", 15) || !strncmp(command, "AT+CIPAP_DEF=\"", 14) ||
        !strcmp(command, "AT+CIPMUX=1") || !strncmp(command, "AT+CIPSERVER=1,", 15)) {
        ok = 1;
    } else if (!strcmp(command, "ATE0")) {
        echo_on = 0;
        ok = 1;
    } else if (!strcmp(command, "AT+CWLAP")) {
        for (int i = 0; i < b.networks; i++)
            n += snprintf(out + n, sizeof out - n, "+CWLAP:(3,\"%s\",%d,\"1a:fe:34:00:00:%02x\",%d)\r\n",
                          b.name[i], -45 - 7 * i, i, 1 + i * 5 % 13);
        ok = 1;
    } else if (!strncmp(command, "AT+CWJAP_DEF=", 13)) {
        p = command + 13;
        joined = 0;
        if (parse_quoted(&p, name, sizeof name) && *p++ == ',' && parse_quoted(&p, password, sizeof password) && !*p)
            for (int i = 0; i < b.networks; i++)
                if (!strcmp(name, b.name[i]) && !strcmp(password, b.password[i]))
                    joined = 1;
        n += snprintf(out + n, sizeof out - n, joined ? "WIFI CONNECTED\r\nWIFI GOT IP\r\n" : "+CWJAP:2\r\n");
        ok = joined;
        failure = "FAIL";
    } else if (!strcmp(command, "AT+CIPSTA_CUR?") && joined) {
        strcpy(name, b.station_ip);
        if ((dot = strrchr(name, '.')))
            strcpy(dot, ".1");
        n += snprintf(out + n, sizeof out - n, "+CIPSTA_CUR:ip:\"%s\"\r\n+CIPSTA_CUR:gateway:\"%s\"\r\n"
                      "+CIPSTA_CUR:netmask:\"255.255.255.0\"\r\n", b.station_ip, name);
        ok = 1;
    } else if (!strncmp(command, "AT+CWSAP_DEF=", 13)) {
        p = command + 13;
        if (parse_quoted(&p, name, sizeof name) && *p++ == ',' && parse_quoted(&p, password, sizeof password) &&
            sscanf(p, ",%d,%d", &channel, &encryption) == 2)
            ok = encryption != 1 && (encryption == 0 || strlen(password) >= 8);
    }
    n += snprintf(out + n, sizeof out - n, "\r\n%s\r\n", ok ? "OK" : failure);
    send_stream(out, n);
}

static void wifi_bytes(const unsigned char *data)
{
    for (int i = 0; i < REPORT_SIZE; i++) {
        if (!data[i])
            continue;
        if (line_length == sizeof line - 1)
            line_length = 0;
        line[line_length++] = data[i];
        if (line_length >= 2 && line[line_length - 2] == '\r' && line[line_length - 1] == '\n') {
            line[line_length - 2] = 0;
            line_length = 0;
            wifi_command(line);
        }
    }
}

static int flash_blank(void)
{
    for (int i = 0; i < data_total * PACKET_SIZE; i++)
        if (flash[i] != 0xFF)
            return 0;
    return 1;
}

/* Info packet, start packet, data packets, closing info packet; one answer each, none out of order. */
static void bootloader_packet(void)
{
    unsigned char answer[REPORT_SIZE] = {0};
    struct board b;
    int pages, answered = 1;
    FILE *f;

    read_board(&b);
    answer[60] = b.version;
    if (boot_state <= 1 && packet[0] == INFO_PACKET_MARK) {
        memcpy(first_info, packet, PACKET_SIZE);
        data_total = (packet[1] | packet[2] << 8) - 3;
        if (data_total < 0 || data_total * PACKET_SIZE > FLASH_SIZE)
            data_total = 0;
        boot_state = 1;
    } else if (boot_state == 1 && packet[0] == ERASE_COMMAND) {
        pages = packet[1] | packet[2] << 8;
        memset(flash, 0xFF, pages * PAGE_SIZE < FLASH_SIZE ? pages * PAGE_SIZE : FLASH_SIZE);
        data_written = 0;
        boot_state = data_total ? 2 : 3;
    } else if (boot_state == 2) {
        memcpy(flash + data_written * PACKET_SIZE, packet, PACKET_SIZE);
        if (++data_written == data_total)
            boot_state = 3;
    } else if (boot_state == 3 && packet[0] == INFO_PACKET_MARK) {
        if (!memcmp(packet, first_info, PACKET_SIZE) && !flash_blank()) {
            answer[61] = 170;
            if ((f = fopen(board_path(".flash"), "wb"))) {
                fwrite(flash, PACKET_SIZE, data_total, f);
                fclose(f);
            }
        }
        boot_state = 0;
    } else {
        answered = 0;
    }
    if (answered)
        queue_report(answer);
}

static void bootloader_bytes(const unsigned char *data)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    /* A packet's seven reports come back to back; a pause starts a new packet. */
    if ((now.tv_sec - last_report.tv_sec) * 1000 + (now.tv_nsec - last_report.tv_nsec) / 1000000 > 100)
        packet_length = 0;
    last_report = now;
    memcpy(packet + packet_length, data, REPORT_SIZE);
    packet_length += REPORT_SIZE;
    if (packet_length == PACKET_SIZE) {
        packet_length = 0;
        bootloader_packet();
    }
}

static void *watch_board_file(void *unused)
{
    struct stat st;
    (void)unused;
    pthread_mutex_lock(&lock);
    while (running) {
        int present = getenv("BOARD_FILE") && stat(getenv("BOARD_FILE"), &st) == 0;
        if (present != plugged) {
            plugged = present;
            queue_count = line_length = packet_length = joined = boot_state = 0;
            echo_on = 1;
            post(present ? NOTIFY_PLUGGED : NOTIFY_UNPLUGGED);
            post(NOTIFY_CHANGED);
        }
        pthread_mutex_unlock(&lock);
        usleep(200000);
        pthread_mutex_lock(&lock);
    }
    pthread_mutex_unlock(&lock);
    return NULL;
}

int Connect(unsigned long window)
{
    int ok = 1;
    pthread_mutex_lock(&lock);
    host = window;
    if (!display && (display = XOpenDisplay(NULL)))
        post_atom = XInternAtom(display, "_SWF_PostMessageAtom", False);
    if (!display)
        ok = 0;
    else if (!running) {
        running = 1;
        pthread_create(&watcher, NULL, watch_board_file, NULL);
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int Disconnect(void)
{
    pthread_mutex_lock(&lock);
    int was_running = running;
    running = 0;
    pthread_mutex_unlock(&lock);
    if (was_running)
        pthread_join(watcher, NULL);
    pthread_mutex_lock(&lock);
    if (display)
        XCloseDisplay(display);
    display = NULL;
    plugged = notify = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}

int GetHandle(int vendor_id, int product_id)
{
    return plugged && vendor_id == VENDOR_ID && product_id == PRODUCT_ID ? DEVICE_HANDLE : 0;
}

int GetVendorID(int handle)
{
    return handle == DEVICE_HANDLE ? VENDOR_ID : 0;
}

int GetProductID(int handle)
{
    return handle == DEVICE_HANDLE ? PRODUCT_ID : 0;
}

void SetReadNotify(int handle, int on)
{
    pthread_mutex_lock(&lock);
    if (handle == DEVICE_HANDLE)
        notify = on;
    pthread_mutex_unlock(&lock);
}

/* Hands over the oldest report: byte 0 the report ID, then 64 data bytes. */
int Read(int handle, unsigned char *buffer)
{
    int ok = 0;
    pthread_mutex_lock(&lock);
    if (handle == DEVICE_HANDLE && queue_count) {
        buffer[0] = 0;
        memcpy(buffer + 1, queue[queue_head], REPORT_SIZE);
        queue_head = (queue_head + 1) % QUEUE_SIZE;
        queue_count--;
        ok = 1;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int WriteEx(int vendor_id, int product_id, unsigned char *buffer)
{
    struct board b;
    pthread_mutex_lock(&lock);
    int ok = plugged && vendor_id == VENDOR_ID && product_id == PRODUCT_ID;
    if (ok) {
        read_board(&b);
        if (b.wifi)
            wifi_bytes(buffer + 1);
        else
            bootloader_bytes(buffer + 1);
    }
    pthread_mutex_unlock(&lock);
    return ok;
}
