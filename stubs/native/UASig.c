/* Stand-in for UASig.dll, the VoIP signalling and media stack of the IP phone (a device).
 * It keeps the stack's state: the stack mode (SetStack), the audio properties file
 * (LoadAudioProperties), whether the stack runs (InitTSCIP, CloseTSCIP), and the messages the
 * running stack has for the application, read one at a time by ReceiveUAMessage.
 * HandUAMessage is not a function of the real stack: it hands the stack a message as the device
 * raises it (a media error, for instance), so that ReceiveUAMessage delivers it. */
#include <arpa/inet.h>
#include <pthread.h>
#include <string.h>

#define SUCCESS 0
#define ERROR_IPLAN_NOT_FOUND 145
#define ERROR_TSCIP_ALREADY_INITIALIZED 148
#define ERROR_MEDIA 153
#define ERROR_BAD_PARAM_FLAG 156
#define IF_IP_API 1
#define IF_ABERS 2
#define SEGMENT_SIZE 160 /* bytes of one 20 ms frame at 8 kHz, the rate of every codec */
#define MAX_MESSAGES 16
#define MAX_MESSAGE 256

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int stack_mode, running;
static char audio_file[1024];
static unsigned char messages[MAX_MESSAGES][MAX_MESSAGE];
static int lengths[MAX_MESSAGES], first, count;

int SetStack(int mode)
{
    if (mode != IF_IP_API && mode != IF_ABERS)
        return ERROR_BAD_PARAM_FLAG;
    stack_mode = mode;
    return SUCCESS;
}

void LoadAudioProperties(const char *file)
{
    strncpy(audio_file, file ? file : "", sizeof audio_file - 1);
}

/* Starts the stack towards the IP address of the PBX's IP board. */
int InitTSCIP(int mode, int codec, const char *ip, int *segmentSize, int hwnd)
{
    struct in_addr addr;
    (void)mode; (void)codec; (void)hwnd;
    if (running)
        return ERROR_TSCIP_ALREADY_INITIALIZED;
    if (!ip || inet_pton(AF_INET, ip, &addr) != 1)
        return ERROR_IPLAN_NOT_FOUND;
    *segmentSize = SEGMENT_SIZE;
    running = 1;
    return SUCCESS;
}

void CloseTSCIP(void)
{
    pthread_mutex_lock(&lock);
    running = 0;
    count = 0;
    pthread_mutex_unlock(&lock);
}

/* Plays a test wave: only a running stack has a media path. */
int TestWave(int wave)
{
    (void)wave;
    return running ? SUCCESS : ERROR_MEDIA;
}

/* Idle: no message waits for the application. */
int VTAIdle(void)
{
    return count == 0;
}

/* Copies the oldest waiting message into data and its length into *length (0: none). */
void ReceiveUAMessage(unsigned char *data, int *length)
{
    pthread_mutex_lock(&lock);
    *length = 0;
    if (count > 0) {
        memcpy(data, messages[first], lengths[first]);
        *length = lengths[first];
        first = (first + 1) % MAX_MESSAGES;
        count--;
    }
    pthread_mutex_unlock(&lock);
}

void HandUAMessage(const unsigned char *data, int length)
{
    pthread_mutex_lock(&lock);
    if (running && count < MAX_MESSAGES && length > 0 && length <= MAX_MESSAGE) {
        int i = (first + count) % MAX_MESSAGES;
        memcpy(messages[i], data, length);
        lengths[i] = length;
        count++;
    }
    pthread_mutex_unlock(&lock);
}
