/* Stand-in for Windows Installer's msi.dll (libmsistub.so, mapped in by a <dllmap> in the program's .config):
   the two functions the setup programs call, over the product list that the msiexec.exe stand-in writes,
   $MSI_PRODUCTS (default ~/.msi-products), one product a line: ProductCode TAB UpgradeCode TAB name TAB version. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static FILE *open_list(const char *mode) {
	char path[4096];
	const char *p = getenv("MSI_PRODUCTS");
	if (!p) { snprintf(path, sizeof path, "%s/.msi-products", getenv("HOME")); p = path; }
	return fopen(p, mode);
}

/* Writes the index-th product code of the upgrade code into productCode; 259 (no more items) after the last. */
unsigned MsiEnumRelatedProducts(const char *upgradeCode, int reserved, int index, char *productCode) {
	char line[1024];
	unsigned ret = 259;
	FILE *f = open_list("r");
	if (!f) return ret;
	while (fgets(line, sizeof line, f)) {
		char *code = strtok(line, "\t"), *upgrade = strtok(NULL, "\t");
		if (upgrade && strcasecmp(upgrade, upgradeCode) == 0 && index-- == 0) {
			snprintf(productCode, 39, "%s", code);
			ret = 0;
			break;
		}
	}
	fclose(f);
	return ret;
}

/* installState 2 (absent) removes the product from the list; 1605 (unknown product) when it isn't there. */
unsigned MsiConfigureProduct(const char *product, int installLevel, unsigned installState) {
	char line[1024], *kept = NULL;
	size_t size = 0;
	int found = 0;
	FILE *f = open_list("r"), *out;
	if (!f) return 1605;
	out = open_memstream(&kept, &size);
	while (fgets(line, sizeof line, f)) {
		if (strncasecmp(line, product, strlen(product)) == 0 && line[strlen(product)] == '\t') found = 1;
		else fputs(line, out);
	}
	fclose(f);
	fclose(out);
	if (found && installState == 2 && (f = open_list("w"))) { fputs(kept, f); fclose(f); }
	free(kept);
	return found ? 0 : 1605;
}
