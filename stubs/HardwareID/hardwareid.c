/* Stands in for HardwareID.dll, the Windows library that ElraVik.FingerPrint asks for a machine's
 * hardware ID. Here it reads this Linux machine's disk serial number (/sys/block) or the address of
 * its first physical network adapter (/sys/class/net) and returns a hash of it, so the ID stays the
 * same from run to run. Only the members FingerPrint declares are here; the CPU and BIOS sources are
 * not read (FingerPrint never asks for them). Mapped by <dllmap> in ElraVik.dll.config. */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static char license_key[256];
static char app_name[256];

void SetLicenseKey(const char *key) { snprintf(license_key, sizeof license_key, "%s", key ? key : ""); }
void SetAppName(const char *name) { snprintf(app_name, sizeof app_name, "%s", name ? name : ""); }

/* First line of a file, without trailing white space; its length, or 0. */
static size_t read_line(const char *path, char *out, size_t n)
{
    FILE *f = fopen(path, "r");
    size_t len = 0;
    out[0] = '\0';
    if (!f) return 0;
    if (fgets(out, (int)n, f)) {
        len = strlen(out);
        while (len > 0 && (out[len - 1] == '\n' || out[len - 1] == '\r' || out[len - 1] == ' ')) out[--len] = '\0';
    }
    fclose(f);
    return len;
}

/* The first entry (by name) of dir whose file under it holds a value; skips names with a prefix in skip. */
static size_t first_value(const char *dir, const char *const files[], const char *const skip[], int physical, char *out, size_t n)
{
    struct dirent **names;
    int count = scandir(dir, &names, NULL, alphasort), i, k;
    size_t len = 0;
    char path[512], probe[512];
    for (i = 0; i < count; i++) {
        const char *name = names[i]->d_name;
        int skipped = name[0] == '.';
        for (k = 0; skip[k] && !skipped; k++) skipped = strncmp(name, skip[k], strlen(skip[k])) == 0;
        snprintf(probe, sizeof probe, "%s/%s/device", dir, name);
        if (physical && !skipped) { DIR *d = opendir(probe); skipped = d == NULL; if (d) closedir(d); }
        for (k = 0; files[k] && !skipped && len == 0; k++) {
            snprintf(path, sizeof path, "%s/%s/%s", dir, name, files[k]);
            len = read_line(path, out, n);
            if (strcmp(out, "00:00:00:00:00:00") == 0) len = 0;
        }
    }
    for (i = 0; i < count; i++) free(names[i]);
    if (count >= 0) free(names);
    return len;
}

int GetHardwareId(int hdd, int nic, int cpu, int bios, char *hwid, int max)
{
    static const char *const disk_files[] = { "serial", "device/serial", "device/wwid", NULL };
    static const char *const disk_skip[] = { "loop", "ram", "zram", "sr", "dm-", "md", NULL };
    static const char *const net_files[] = { "address", NULL };
    static const char *const net_skip[] = { "lo", NULL };
    char source[1024] = "", part[256];
    unsigned long long hash = 1469598103934665603ULL;
    size_t i;
    char id[24];
    (void)cpu; (void)bios;
    if (hdd && first_value("/sys/block", disk_files, disk_skip, 0, part, sizeof part)) strncat(source, part, sizeof source - strlen(source) - 1);
    if (nic && first_value("/sys/class/net", net_files, net_skip, 1, part, sizeof part)) strncat(source, part, sizeof source - strlen(source) - 1);
    if (source[0] == '\0' || hwid == NULL || max <= 0) return 0;
    for (i = 0; source[i]; i++) { hash ^= (unsigned char)source[i]; hash *= 1099511628211ULL; }
    snprintf(id, sizeof id, "%04llX-%04llX-%04llX-%04llX", (hash >> 48) & 0xFFFF, (hash >> 32) & 0xFFFF, (hash >> 16) & 0xFFFF, hash & 0xFFFF);
    snprintf(hwid, (size_t)max, "%s", id);
    return (int)strlen(hwid);
}

static int vendor_is(const char *vendor, const char *product)
{
    char line[256];
    if (!read_line("/sys/class/dmi/id/sys_vendor", line, sizeof line) || strstr(line, vendor) == NULL) return 0;
    return product == NULL || (read_line("/sys/class/dmi/id/product_name", line, sizeof line) && strstr(line, product) != NULL);
}

int IsInsideVMWare(void) { return vendor_is("VMware", NULL); }
int IsInsideVirtualPC(void) { return vendor_is("Microsoft", "Virtual Machine"); }
