# Builds the Projector with its stand-ins, installs what it reads from baseDir (Mono's paths),
# runs the tests, or starts it as the room would.
BASE = /dalraFen/projector
LOGS = /usr/share/dalraFen/projector
CNX = x~!7~!rtmp://127.0.0.1/live~!127.0.0.1~!1935~!42
UPLOAD_PORT = 8088
export MONO_IOMAP = all
export BROWSER = $(CURDIR)/stubs/browser

# The tests build the Projector (and with it stubs/win32) and the upload stand-in; op4 then takes stubs/win32.
build:
	dotnet build tests/Projector.Tests.vbproj
	dotnet build stubs/op4/op4.vbproj

install: build
	mkdir -p $(BASE)/graphics $(LOGS)
	cp src/graphics/*.ico $(BASE)/graphics/
	cp stubs/op4/bin/Debug/net48/op4.exe stubs/op4/bin/Debug/net48/op4.exe.config stubs/win32/libwin32.so $(BASE)/

test: install
	xvfb-run -a -s "-screen 0 1280x1024x24" mono tests/bin/Debug/net48/Projector.Tests.exe "$(CNX)"

start: install
	cp room.swf $(BASE)/projector.swf
	mono stubs/upload/bin/Debug/net48/upload.exe $(UPLOAD_PORT) & \
	if [ -z "$$DISPLAY" ]; then Xvfb :77 -screen 0 1280x1024x24 & export DISPLAY=:77; sleep 1; fi; \
	mono src/bin/Debug/net48/Projector.exe "$(CNX)"; kill %1

.PHONY: build install test start
