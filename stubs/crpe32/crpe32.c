/* Stand-in for Crystal Reports' print engine crpe32.dll (libcrpe32stub.so, mapped in by a <dllmap> in the program's
   .config): the calls that 008's screen report makes. A report renderer can't be had, so a print job to a window
   opens the report file and, when started, writes what the window would show its reader - the report file, the
   title, the selection formula, the formulas and the window's place - as one block to crpe32.txt in the current
   folder. Its error codes are its own: 0 none, 501 no such job, 508 report file not found. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAXJOBS 16
#define MAXFORMULAS 32

struct job {
	int open;
	short error;
	char *report, *title, *selection, *formulas[MAXFORMULAS];
	int nformulas, toWindow;
	short left, top, width, height;
	int style;
};

static struct job jobs[MAXJOBS + 1];
static int engineOpen;
static short lastError;

static char *copy(const char *s) { return strdup(s ? s : ""); }

static struct job *get(int n) {
	if (n < 1 || n > MAXJOBS || !jobs[n].open) { lastError = 501; return NULL; }
	return &jobs[n];
}

int PEOpenEngine(void) { engineOpen = 1; return 1; }

/* Job numbers start at 1; 0 when the engine is closed or the report file can't be opened (the path as Windows
   writes it, backslashes read as folder separators). */
int PEOpenPrintJob(const char *rptName) {
	char *path = copy(rptName), *p;
	FILE *f;
	int n;
	for (p = path; *p; p++) if (*p == '\\') *p = '/';
	f = engineOpen ? fopen(path, "rb") : NULL;
	free(path);
	if (!f) { lastError = 508; return 0; }
	fclose(f);
	for (n = 1; n <= MAXJOBS && jobs[n].open; n++) ;
	if (n > MAXJOBS) { lastError = 501; return 0; }
	memset(&jobs[n], 0, sizeof jobs[n]);
	jobs[n].open = 1;
	jobs[n].report = copy(rptName);
	return n;
}

int PESetSelectionFormula(int n, const char *formula) {
	struct job *j = get(n);
	if (!j) return 0;
	free(j->selection);
	j->selection = copy(formula);
	return 1;
}

int PESetFormula(int n, const char *name, const char *formula) {
	struct job *j = get(n);
	size_t size;
	if (!j || j->nformulas == MAXFORMULAS) return 0;
	size = strlen(name) + strlen(formula) + 2;
	j->formulas[j->nformulas] = malloc(size);
	snprintf(j->formulas[j->nformulas++], size, "%s=%s", name, formula);
	return 1;
}

int PEOutputToWindow(int n, const char *title, short left, short top, short width, short height, int style, int parent) {
	struct job *j = get(n);
	if (!j) return 0;
	free(j->title);
	j->title = copy(title);
	j->left = left; j->top = top; j->width = width; j->height = height; j->style = style;
	j->toWindow = 1;
	return 1;
}

int PEStartPrintJob(int n, int wait) {
	struct job *j = get(n);
	FILE *out;
	int i;
	if (!j) return 0;
	if (!j->toWindow || !(out = fopen("crpe32.txt", "a"))) return 0;
	fprintf(out, "Report=%s\nTitle=%s\nWindow=%d,%d,%d,%d style %d\nSelectionFormula=%s\n", j->report, j->title,
		j->left, j->top, j->width, j->height, j->style, j->selection ? j->selection : "");
	for (i = 0; i < j->nformulas; i++) fprintf(out, "Formula=%s\n", j->formulas[i]);
	fclose(out);
	return 1;
}

/* 3: the job has completed (it is written at once). */
int PEGetJobStatus(int n, int status) { return get(n) ? 3 : 0; }

short PEGetErrorCode(int n) { struct job *j = n ? get(n) : NULL; return j ? j->error : lastError; }

int PEClosePrintJob(int n) {
	struct job *j = get(n);
	int i;
	if (!j) return 0;
	free(j->report); free(j->title); free(j->selection);
	for (i = 0; i < j->nformulas; i++) free(j->formulas[i]);
	memset(j, 0, sizeof *j);
	return 1;
}

int PECloseEngine(void) { engineOpen = 0; return 1; }
