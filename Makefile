# Builds WelsaVan, its stand-ins (stubs/) and its tests, and runs them under Mono; see README.md.
SHELL := /bin/bash
# Mono settings: the Windows stand-in's bindings, and where its library is.
export MONO_CONFIG := $(CURDIR)/stubs/win32/mono.config
export LD_LIBRARY_PATH := $(CURDIR)/stubs/win32$(if $(LD_LIBRARY_PATH),:$(LD_LIBRARY_PATH))
UPLOAD_PORT := 8642

.PHONY: test run

test: stubs/win32/libwin32.so
	dotnet test tests/WelsaVan.Tests

# Starts the upload stand-in when nothing listens on its port, then the program from its output
# folder (it reads its icons and settings there).
run: stubs/win32/libwin32.so
	dotnet build src
	dotnet build stubs/UploadService
	(exec 3<>/dev/tcp/localhost/$(UPLOAD_PORT)) 2>/dev/null || (mono stubs/UploadService/bin/Debug/net48/UploadService.exe $(UPLOAD_PORT) uploads &)
	cd src/bin/Debug/net48 && mono WelsaVan.exe

stubs/win32/libwin32.so: stubs/win32/win32.c
	gcc -O2 -Wall -shared -fPIC -o $@ $< -lX11 -lgdiplus -lpthread
