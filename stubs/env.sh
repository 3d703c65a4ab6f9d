# Environment for running the suite with the stand-ins of this folder on this machine; sourced by
# the README's commands and .ci/run. Stand-in programs (sc, ...) come first on PATH, the native
# stand-ins (libkernel32.so, ...) from stubs/bin; backslash paths work; the Windows event log is kept
# as files in $MONO_EVENTLOG_DIR; the stand-in SCM keeps its services in $SCM_STUB_DIR.
stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
export PATH="$stubs:$PATH" LD_LIBRARY_PATH="$stubs/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}" MONO_IOMAP=all
export MONO_EVENTLOG_DIR="${MONO_EVENTLOG_DIR:-/tmp/eventlog}" SCM_STUB_DIR="${SCM_STUB_DIR:-/tmp/scm-stub}"
export MONO_EVENTLOG_TYPE="local:$MONO_EVENTLOG_DIR"
