# "make" builds Carbon, RumShot, the example, the tests and the stand-in for Windows
# (stubs/win32); "make test" also runs the tests under Xvfb.
STUB := $(CURDIR)/stubs/win32/lib
NUGET_PACKAGES ?= $(HOME)/.nuget/packages
XUNIT := $(NUGET_PACKAGES)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe

all: $(STUB)/libwin32.so
	dotnet build RumShot.sln

$(STUB)/libwin32.so: stubs/win32/win32.c
	mkdir -p $(STUB)
	gcc -shared -fPIC -Wall -o $@ $< -lX11 -lgdiplus -ldl
	for name in user32 User32 gdi32 kernel32 uxtheme shell32; do ln -sf libwin32.so $(STUB)/lib$$name.so; done

test: all
	HOME=$$(mktemp -d) LD_LIBRARY_PATH=$(STUB) MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" \
		mono $(XUNIT) tests/bin/Debug/net48/Tests.dll -parallel none

.PHONY: all test
