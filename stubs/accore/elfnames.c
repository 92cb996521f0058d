/* Part of the accore.dll stand-in's build: gives exported symbols of a 64-bit ELF shared library
   names that the linker will not take (it reads "@@" as a symbol version), e.g.
   "?acedPostCommand@@YAHPEB_W@Z". Each OLD=NEW pair renames a dynamic symbol (both names of one
   length); the SysV hash table is then rebuilt, so link with --hash-style=sysv.
   Usage: elfnames LIBRARY OLD=NEW... */
#include <elf.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

static unsigned long elf_hash(const unsigned char *name) {
    unsigned long h = 0, g;
    while (*name) {
        h = (h << 4) + *name++;
        g = h & 0xF0000000UL;
        if (g) h ^= g >> 24;
        h &= ~g;
    }
    return h;
}

int main(int argc, char **argv) {
    FILE *file;
    long size;
    unsigned char *data;
    Elf64_Ehdr *header;
    Elf64_Shdr *sections, *symbols = NULL, *hash = NULL;
    Elf64_Sym *sym;
    char *strings;
    size_t count, i;
    int a;
    unsigned int *table, nbucket, nchain, *bucket, *chain;

    if (argc < 3 || !(file = fopen(argv[1], "r+b"))) {
        fprintf(stderr, "usage: elfnames LIBRARY OLD=NEW...\n");
        return 1;
    }
    fseek(file, 0, SEEK_END);
    size = ftell(file);
    data = malloc(size);
    fseek(file, 0, SEEK_SET);
    if (fread(data, 1, size, file) != (size_t)size) return 1;

    header = (Elf64_Ehdr *)data;
    sections = (Elf64_Shdr *)(data + header->e_shoff);
    for (i = 0; i < header->e_shnum; i++) {
        if (sections[i].sh_type == SHT_DYNSYM) symbols = &sections[i];
        if (sections[i].sh_type == SHT_HASH) hash = &sections[i];
    }
    if (!symbols || !hash) {
        fprintf(stderr, "elfnames: %s has no dynamic symbols or no SysV hash table\n", argv[1]);
        return 1;
    }
    sym = (Elf64_Sym *)(data + symbols->sh_offset);
    count = symbols->sh_size / sizeof(Elf64_Sym);
    strings = (char *)(data + sections[symbols->sh_link].sh_offset);

    for (a = 2; a < argc; a++) {
        char *old = argv[a], *new = strchr(old, '=');
        int found = 0;
        if (!new || (size_t)(new - old) != strlen(new + 1)) {
            fprintf(stderr, "elfnames: %s is not OLD=NEW of one length\n", old);
            return 1;
        }
        *new++ = 0;
        for (i = 1; i < count; i++)
            if (strcmp(strings + sym[i].st_name, old) == 0) {
                memcpy(strings + sym[i].st_name, new, strlen(new));
                found = 1;
            }
        if (!found) {
            fprintf(stderr, "elfnames: no symbol %s\n", old);
            return 1;
        }
    }

    table = (unsigned int *)(data + hash->sh_offset);
    nbucket = table[0];
    nchain = table[1];
    bucket = table + 2;
    chain = bucket + nbucket;
    memset(bucket, 0, (nbucket + nchain) * sizeof(unsigned int));
    for (i = 1; i < nchain; i++) {
        unsigned int b = elf_hash((unsigned char *)strings + sym[i].st_name) % nbucket;
        chain[i] = bucket[b];
        bucket[b] = (unsigned int)i;
    }

    fseek(file, 0, SEEK_SET);
    fwrite(data, 1, size, file);
    fclose(file);
    return 0;
}
