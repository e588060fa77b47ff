# make test: builds everything and runs the tests under Mono on an Xvfb display.
# make start: starts the error-report server stand-in and the example host.
OUT = bin/Debug/net48
PACKAGES = $(shell dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
PORT = 8765

build:
	dotnet build tests
	dotnet build example
	dotnet build stubs/ErrorServer
	gcc -shared -fPIC -o tests/$(OUT)/MAPI32.DLL stubs/mapi32.c
	cp tests/$(OUT)/MAPI32.DLL example/$(OUT)/

# -noreset: Xvfb otherwise resets when its first, short-lived client disconnects, and Windows
# Forms' own connection then fails now and then.
test: build
	xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" env MONO_IOMAP=all XDG_CONFIG_HOME=$$(mktemp -d) \
	  mono $(PACKAGES)xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
	  tests/$(OUT)/WTErrorReportingErrors.Tests.dll -noappdomain

start: build
	mkdir -p received
	mono stubs/ErrorServer/$(OUT)/ErrorServer.exe $(PORT) received & \
	MONO_IOMAP=all http_proxy=http://127.0.0.1:$(PORT) mono example/$(OUT)/Example.exe; \
	kill $$!

.PHONY: build test start
