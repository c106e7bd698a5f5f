/* Stand-in for the label scale's driver library (rtsdrv), a device SDK that can't be had: the two functions that
   JalvoTia.Module.Win.rtsdrv declares. The PLU record's layout is the one declared in 003's PLU.vb. */
#include <stdio.h>
#include <string.h>
#include <unistd.h>
#include <arpa/inet.h>
#include <sys/socket.h>

typedef struct {
    char Name[40]; int LFCode; char Code[10]; int BarCode; int UnitPrice; int WeightUnit; int Deptment;
    double Tare; int ShlefTime; int PackageType; float PackageWeight; int Tolerance; int Message1; int Reserved;
    int Reserved1; int Message2; int Reserved2; int MultiLabel; int Rebate; int Account;
} PLU;

#define SCALE_PORT 5001

/* Connects to the scale at ipAddr; negative when nothing answers there. */
int rtscaleConnectEx(const char *user, const char *cfgFile, const char *ipAddr) {
    struct sockaddr_in a = { 0 };
    struct timeval t = { 2, 0 };
    int s, r;
    a.sin_family = AF_INET; a.sin_port = htons(SCALE_PORT);
    if (inet_pton(AF_INET, ipAddr, &a.sin_addr) != 1) return -2;
    if ((s = socket(AF_INET, SOCK_STREAM, 0)) < 0) return -3;
    setsockopt(s, SOL_SOCKET, SO_SNDTIMEO, &t, sizeof t);
    r = connect(s, (struct sockaddr *)&a, sizeof a);
    close(s);
    return r == 0 ? 0 : -1;
}

/* Writes the first record's fields into the caller's buffer (its capacity is 255 characters); 0 on success. */
int rtscalePLUToStr(const PLU *plus, char *buffer) {
    const PLU *p = plus;
    if (!p || !buffer) return -1;
    snprintf(buffer, 255, "%.40s,%d,%.10s,%d,%d,%d,%d,%.2f,%d,%d,%.2f,%d,%d,%d,%d,%d,%d,%d,%d,%d",
        p->Name, p->LFCode, p->Code, p->BarCode, p->UnitPrice, p->WeightUnit, p->Deptment, p->Tare, p->ShlefTime,
        p->PackageType, p->PackageWeight, p->Tolerance, p->Message1, p->Reserved, p->Reserved1, p->Message2,
        p->Reserved2, p->MultiLabel, p->Rebate, p->Account);
    return 0;
}
