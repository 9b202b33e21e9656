# make test: builds both libraries, their examples and the stand-ins in stubs/, and runs all tests.
# Windows Forms needs a display (xvfb-run); times and cultures are fixed for the tests.
export TZ = UTC
export LANG = C.UTF-8
export MONO_IOMAP = all

test: build
	xvfb-run -a dotnet test norviza/tests
	xvfb-run -a dotnet test galrania/tests

build:
	dotnet build norviza/example
	dotnet build galrania/example

.PHONY: test build
