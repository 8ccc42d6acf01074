/*
 * Stand-in for kernel32 (Windows): the find-file, attribute and create-file calls of the transfer core's
 * path enumeration (Relativity.Transfer.Enumeration.Native.NativeMethods), and the find-file, attribute and
 * disk-space calls of part 020's Utility.Directory and Utility.DriveSpace, done on this machine's file system.
 * Mono maps the "kernel32" DllImports of Relativity.Transfer.dll here (Relativity.Transfer.dll.config), and
 * the "kernel32.dll" ones of kCura.dll (kCura.dll.config).
 * Paths come in as Windows paths (UTF-16, or UTF-8 where the declaration is Auto): a \\?\ prefix is dropped
 * and back slashes become slashes.
 * The Win32 error code of a call is left in errno, which Mono hands to Marshal.GetLastWin32Error.
 */
#define _GNU_SOURCE
#include <dirent.h>
#include <errno.h>
#include <fcntl.h>
#include <fnmatch.h>
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <unistd.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_PATH_NOT_FOUND 3
#define ERROR_ACCESS_DENIED 5
#define ERROR_NO_MORE_FILES 18
#define ERROR_DIRECTORY 267
#define INVALID_HANDLE ((void *)(intptr_t)-1)
/* No descriptor Mono knows, so its close of the SafeFileHandle leaves every open file alone. */
#define OPENED_HANDLE ((void *)(intptr_t)0x7fffffff)
#define INVALID_ATTRIBUTES 0xFFFFFFFFu

#define ATTR_READONLY 0x1
#define ATTR_DIRECTORY 0x10
#define ATTR_NORMAL 0x80
#define ATTR_REPARSE_POINT 0x400

#define FIND_MAGIC 0x46494e44

/* WIN32_FIND_DATAW */
typedef struct {
	uint32_t attributes;
	uint32_t creation_low, creation_high;
	uint32_t access_low, access_high;
	uint32_t write_low, write_high;
	uint32_t size_high, size_low;
	uint32_t reserved0, reserved1;
	uint16_t file_name[260];
	uint16_t alternate_file_name[14];
} find_data;

/* WIN32_FIND_DATA of part 020's Directory, a CharSet.Auto class, as Mono lays it out off Windows: UTF-8 names. */
typedef struct {
	uint32_t fields[11];
	char file_name[260];
	char alternate_file_name[14];
} find_data_utf8;

typedef struct {
	int magic;
	char *directory;
	char **names;
	int count;
	int next;
} find_handle;

/* UTF-8 Windows path -> local path, in place. */
static char *local_path(char *path)
{
	for (char *c = path; *c; c++)
		if (*c == '\\')
			*c = '/';
	/* \\?\UNC\server\share -> //server/share; \\?\C:\x or \\?\/x -> C:/x or /x */
	if (strncmp(path, "//?/UNC/", 8) == 0)
		memmove(path + 2, path + 8, strlen(path + 8) + 1);
	else if (strncmp(path, "//?/", 4) == 0)
		memmove(path, path + 4, strlen(path + 4) + 1);
	return path;
}

/* UTF-16 Windows path -> UTF-8 local path. */
static char *to_local_path(const uint16_t *path)
{
	size_t length = 0;
	while (path[length])
		length++;
	char *result = malloc(length * 3 + 2), *out = result;
	for (size_t i = 0; i < length; i++) {
		uint32_t c = path[i];
		if (c >= 0xD800 && c < 0xDC00 && i + 1 < length && path[i + 1] >= 0xDC00 && path[i + 1] < 0xE000)
			c = 0x10000 + ((c - 0xD800) << 10) + (path[++i] - 0xDC00);
		if (c < 0x80) {
			*out++ = (char)c;
		} else if (c < 0x800) {
			*out++ = (char)(0xC0 | (c >> 6));
			*out++ = (char)(0x80 | (c & 0x3F));
		} else if (c < 0x10000) {
			*out++ = (char)(0xE0 | (c >> 12));
			*out++ = (char)(0x80 | ((c >> 6) & 0x3F));
			*out++ = (char)(0x80 | (c & 0x3F));
		} else {
			*out++ = (char)(0xF0 | (c >> 18));
			*out++ = (char)(0x80 | ((c >> 12) & 0x3F));
			*out++ = (char)(0x80 | ((c >> 6) & 0x3F));
			*out++ = (char)(0x80 | (c & 0x3F));
		}
	}
	*out = 0;
	return local_path(result);
}

/* UTF-8 name -> UTF-16, cut to capacity - 1 units. */
static void to_wide(const char *name, uint16_t *out, size_t capacity)
{
	const unsigned char *s = (const unsigned char *)name;
	size_t n = 0;
	while (*s && n + 1 < capacity) {
		uint32_t c = *s++;
		if (c >= 0xF0) {
			c = ((c & 0x07) << 18) | ((s[0] & 0x3F) << 12) | ((s[1] & 0x3F) << 6) | (s[2] & 0x3F);
			s += 3;
		} else if (c >= 0xE0) {
			c = ((c & 0x0F) << 12) | ((s[0] & 0x3F) << 6) | (s[1] & 0x3F);
			s += 2;
		} else if (c >= 0xC0) {
			c = ((c & 0x1F) << 6) | (s[0] & 0x3F);
			s += 1;
		}
		if (c >= 0x10000) {
			if (n + 2 >= capacity)
				break;
			c -= 0x10000;
			out[n++] = (uint16_t)(0xD800 + (c >> 10));
			out[n++] = (uint16_t)(0xDC00 + (c & 0x3FF));
		} else {
			out[n++] = (uint16_t)c;
		}
	}
	out[n] = 0;
}

static int win32_error(int unix_error)
{
	switch (unix_error) {
	case ENOENT: return ERROR_FILE_NOT_FOUND;
	case ENOTDIR: return ERROR_PATH_NOT_FOUND;
	case EACCES:
	case EPERM: return ERROR_ACCESS_DENIED;
	default: return unix_error;
	}
}

/* Attributes of a path: a link is a reparse point, a directory when it points at one. */
static uint32_t attributes_of(const char *path, struct stat *info)
{
	struct stat link_info;
	uint32_t attributes = 0;
	if (lstat(path, &link_info) != 0)
		return INVALID_ATTRIBUTES;
	*info = link_info;
	if (S_ISLNK(link_info.st_mode)) {
		attributes |= ATTR_REPARSE_POINT;
		if (stat(path, info) != 0)
			*info = link_info;
	}
	if (S_ISDIR(info->st_mode))
		attributes |= ATTR_DIRECTORY;
	if (access(path, W_OK) != 0 && errno == EACCES)
		attributes |= ATTR_READONLY;
	return attributes ? attributes : ATTR_NORMAL;
}

static void file_time(struct timespec time, uint32_t *low, uint32_t *high)
{
	/* 100-nanosecond intervals since 1601-01-01 */
	uint64_t value = ((uint64_t)time.tv_sec + 11644473600ULL) * 10000000ULL + (uint64_t)time.tv_nsec / 100;
	*low = (uint32_t)value;
	*high = (uint32_t)(value >> 32);
}

static int fill(const char *directory, const char *name, find_data *data)
{
	struct stat info;
	size_t length = strlen(directory) + strlen(name) + 2;
	char *path = malloc(length);
	if (strcmp(name, ".") == 0)
		strcpy(path, *directory ? directory : "/");
	else if (strcmp(name, "..") == 0)
		snprintf(path, length, "%s/..", directory);
	else
		snprintf(path, length, "%s/%s", directory, name);
	memset(data, 0, sizeof(*data));
	data->attributes = attributes_of(path, &info);
	free(path);
	if (data->attributes == INVALID_ATTRIBUTES)
		return 0;
	file_time(info.st_ctim, &data->creation_low, &data->creation_high);
	file_time(info.st_atim, &data->access_low, &data->access_high);
	file_time(info.st_mtim, &data->write_low, &data->write_high);
	if (!S_ISDIR(info.st_mode)) {
		data->size_high = (uint32_t)((uint64_t)info.st_size >> 32);
		data->size_low = (uint32_t)info.st_size;
	}
	to_wide(name, data->file_name, 260);
	return 1;
}

static int compare_names(const void *a, const void *b)
{
	return strcmp(*(char *const *)a, *(char *const *)b);
}

static int next_entry(find_handle *handle, find_data *data)
{
	while (handle->next < handle->count) {
		if (fill(handle->directory, handle->names[handle->next++], data)) {
			errno = 0;
			return 1;
		}
	}
	errno = ERROR_NO_MORE_FILES;
	return 0;
}

static void free_find(find_handle *handle)
{
	for (int i = 0; i < handle->count; i++)
		free(handle->names[i]);
	free(handle->names);
	free(handle->directory);
	free(handle);
}

void *FindFirstFileW(const uint16_t *pattern, find_data *data)
{
	char *path = to_local_path(pattern);
	char *slash = strrchr(path, '/');
	char *name_pattern = slash ? slash + 1 : path;
	find_handle *handle = calloc(1, sizeof(find_handle));
	handle->magic = FIND_MAGIC;
	handle->directory = strndup(path, slash ? (size_t)(slash - path) : 0);
	if (!slash)
		handle->directory[0] = 0;

	struct stat info;
	const char *directory = *handle->directory ? handle->directory : "/";
	int found = stat(directory, &info) == 0;
	if (!found || !S_ISDIR(info.st_mode)) {
		int error = found ? ERROR_DIRECTORY : (errno == ENOENT || errno == ENOTDIR) ? ERROR_PATH_NOT_FOUND : win32_error(errno);
		free_find(handle);
		free(path);
		errno = error;
		return INVALID_HANDLE;
	}

	DIR *listing = opendir(directory);
	if (!listing) {
		int error = win32_error(errno);
		free_find(handle);
		free(path);
		errno = error;
		return INVALID_HANDLE;
	}

	/* "." and ".." first, as on NTFS (a drive root has neither), then the names in order. */
	int capacity = 16, dots = 0;
	handle->names = malloc(sizeof(char *) * capacity);
	int is_root = *handle->directory == 0 || strcmp(handle->directory, "/") == 0;
	if (!is_root && fnmatch(name_pattern, ".", 0) == 0) {
		handle->names[handle->count++] = strdup(".");
		handle->names[handle->count++] = strdup("..");
		dots = 2;
	}
	struct dirent *entry;
	while ((entry = readdir(listing)) != NULL) {
		if (strcmp(entry->d_name, ".") == 0 || strcmp(entry->d_name, "..") == 0)
			continue;
		if (fnmatch(name_pattern, entry->d_name, 0) != 0)
			continue;
		if (handle->count == capacity) {
			capacity *= 2;
			handle->names = realloc(handle->names, sizeof(char *) * capacity);
		}
		handle->names[handle->count++] = strdup(entry->d_name);
	}
	closedir(listing);
	free(path);
	qsort(handle->names + dots, handle->count - dots, sizeof(char *), compare_names);

	if (!next_entry(handle, data)) {
		free_find(handle);
		errno = ERROR_FILE_NOT_FOUND;
		return INVALID_HANDLE;
	}
	return handle;
}

int FindNextFileW(void *handle, find_data *data)
{
	find_handle *find = handle;
	if (!find || find == INVALID_HANDLE || find->magic != FIND_MAGIC) {
		errno = 6; /* ERROR_INVALID_HANDLE */
		return 0;
	}
	return next_entry(find, data);
}

/* Closes a find handle. */
int FindClose(void *handle)
{
	if (!handle || handle == INVALID_HANDLE) {
		errno = 6;
		return 0;
	}
	if (((find_handle *)handle)->magic == FIND_MAGIC) {
		free_find(handle);
	} else {
		errno = 6;
		return 0;
	}
	errno = 0;
	return 1;
}

/*
 * Part 020's Directory declares FindFirstFile and FindNextFile with CharSet.Unicode (a UTF-16 pattern, and Mono
 * would take the W entries) over its CharSet.Auto find data: kCura.dll.config sends them to these entries.
 */
static void to_utf8_data(find_handle *handle, const find_data *wide, find_data_utf8 *data)
{
	memset(data, 0, sizeof(*data));
	memcpy(data->fields, wide, offsetof(find_data, file_name));
	strncpy(data->file_name, handle->names[handle->next - 1], sizeof(data->file_name) - 1);
}

void *FindFirstFileUtf8(const uint16_t *pattern, find_data_utf8 *data)
{
	find_data wide;
	void *handle = FindFirstFileW(pattern, &wide);
	if (handle != INVALID_HANDLE)
		to_utf8_data(handle, &wide, data);
	return handle;
}

int FindNextFileUtf8(void *handle, find_data_utf8 *data)
{
	find_data wide;
	if (!FindNextFileW(handle, &wide))
		return 0;
	to_utf8_data(handle, &wide, data);
	return 1;
}

uint32_t GetFileAttributesW(const uint16_t *file_name)
{
	struct stat info;
	char *path = to_local_path(file_name);
	uint32_t attributes = attributes_of(path, &info);
	int error = errno;
	free(path);
	errno = attributes == INVALID_ATTRIBUTES ? win32_error(error) : 0;
	return attributes;
}

/*
 * Opens an existing file for reading, as its one caller (ReadAccessChecker) asks; the other arguments are not used.
 * The caller holds the handle in a SafeFileHandle, which Mono closes itself and not through this library, so the
 * file is closed at once and the handle returned only stands for the open that succeeded.
 */
void *CreateFileW(const uint16_t *file_name, uint32_t access, uint32_t share, void *security, uint32_t disposition, uint32_t flags, void *template_file)
{
	(void)access; (void)share; (void)security; (void)disposition; (void)flags; (void)template_file;
	char *path = to_local_path(file_name);
	int fd = open(path, O_RDONLY);
	int error = errno;
	free(path);
	if (fd < 0) {
		errno = win32_error(error);
		return INVALID_HANDLE;
	}
	close(fd);
	errno = 0;
	return OPENED_HANDLE;
}

/*
 * Part 020's DriveSpace: "Declare Auto" resolves to this undecorated name under Mono, with the directory in
 * UTF-8. The bytes free to this user, the total and the bytes free on the file system that holds it.
 */
int GetDiskFreeSpaceEx(const char *directory, uint64_t *available, uint64_t *total, uint64_t *free_bytes)
{
	struct statvfs info;
	char *path = local_path(strdup(directory));
	int result = statvfs(path, &info);
	int error = errno;
	free(path);
	if (result != 0) {
		errno = win32_error(error);
		return 0;
	}
	*available = (uint64_t)info.f_bavail * info.f_frsize;
	*total = (uint64_t)info.f_blocks * info.f_frsize;
	*free_bytes = (uint64_t)info.f_bfree * info.f_frsize;
	errno = 0;
	return 1;
}
